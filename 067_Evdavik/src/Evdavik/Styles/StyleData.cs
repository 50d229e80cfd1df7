/*
 * Ties one Style to its StyleClass and caches that style's extended value, which holds the value
 * and whether it is inherited. Setting Value writes it to the StyleClass and clears the inherited
 * mark.
 */
using System.Collections.Generic;

namespace Evdavik.Styles
{
	public class StyleData
	{
		public readonly Style style;
		public readonly StyleClass styleclass;
		public readonly StyleValue stylevalue;

		public StyleData(StyleClass styleclass, Style style)
		{
			this.styleclass = styleclass;
			this.style = style;
			stylevalue = styleclass.GetExtendedValue(style);
		}

		public object Value
		{
			get => stylevalue.Value;
			set
			{
				// Assigning null only marks the value inherited; nothing is written to styleclass
				// and the cached value stays.
				if (value == null) { stylevalue.inherited = true; return; }
				styleclass[style] = value;
				stylevalue.Value = value;
				if (stylevalue.inherited) stylevalue.inherited = false;
			}
		}

		public List<IStyleClass> AllValues()
		{
			List<IStyleClass> res = new List<IStyleClass>();
			styleclass.AllValues(style, res);
			return res;
		}
	}
}
