/*
 * A grid column whose template cell is a CabinetCell: setting NFC stores the format cluster and
 * passes it on to the current template, and the template setter refuses any cell that is not a
 * CabinetCell.
 */
using System;
using System.Windows.Forms;

namespace Evdavik.Distribution
{
	public class CabinetColumn : DataGridViewColumn
	{
		public CabinetColumn ()
			: base (new CabinetCell ())
		{		}
		private teldarel.common.INumberFormatCluster m_nfc;
		public teldarel.common.INumberFormatCluster NFC
		{
			get
			{
				return m_nfc;
			}
			set
			{
				m_nfc = value;
				(CellTemplate as CabinetCell).NFC = value;
			}
		}

		public override DataGridViewCell CellTemplate
		{
			get {return base.CellTemplate;}
			set {
				if (value != null && !typeof(CabinetCell).IsAssignableFrom (value.GetType ())) {
					throw new InvalidCastException ("Must be a CustomCell");
				}
				base.CellTemplate = value;
			}
		}
	}
}
