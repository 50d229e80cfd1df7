/*
 * Base for distribution editor panels: SetParameter applies the number formats to the binder and
 * each DoubleBox target before binding the illustration. Derived classes must assign m_binder
 * first.
 */
using System.Windows.Forms;
using Evdavik.BaseCtrl;
using  teldarel.common;

namespace Evdavik.Distribution
{
	public class EditControl : UserControl, IDistributionControl, ICultureChanged
	{
		#region data
		protected FormattedBinder m_binder;
		public EditControl()
		{
		}
		#endregion

		public virtual void OnCultureChanged()
		{
		}

		public virtual void SetParameter (Illustration value,  teldarel.common.INumberFormatCluster nfc)
		{
			// Number format setzen
			m_binder.SetFormats(nfc);
			foreach (var X in m_binder.Bindings)
			{
				DoubleBox DB = X.targetControl as DoubleBox;
				if (DB != null)
					DB.NumberFormat = X.NumberFormat;
			}
			m_binder.DataSource = value;
		}


	}
}
