/*
 * A user control for editing two threshold values of a monitoring object. SetKU stores the object,
 * gives both number boxes the same number format and shows its yellowgreen and redyellow values.
 * Each box's validated handler writes its value back into that stored object, so SetKU must run
 * before the user edits a box. OnCultureChanged retranslates the captions.
 */
using System.Windows.Forms;
using Evdavik;
using Evdavik.Basics;
using Evdavik.Formatting;
using Evdavik.BaseCtrl;

namespace norlebex.Risiken.Forms
{
	public partial class Schwellenwerte : UserControl,
		ICultureChanged
	{
		/// <summary>
		/// The object whose thresholds the boxes edit; assigned only in SetKU and written by both
		/// handlers.
		/// </summary>
		private teldarel.data.KennzahlenUeberwachung m_ku;

		public Schwellenwerte()
		{
			InitializeComponent();
			ResourceCulture.Handle(this);
		}

		#region ICultureChanged Members

		public void OnCultureChanged()
		{
			var localizer = Evdavik.Services._CentralServices.Translator(Evdavik.Central.Instance);
			Ampel.Text = localizer["Ind.Handlungsbedarf"];
			LSchwellenwert1.Text = localizer["Ind.Schwellenwert"];
			LSchwellenwert2.Text = localizer["Ind.Schwellenwert"];
			LKeiner.Text = localizer["Ind.Keiner"];
			LBald.Text = localizer["Ind.Bald"];
			LSofort.Text = localizer["Ind.Sofort"];
		}

		#endregion

		public void SetKU(teldarel.data.KennzahlenUeberwachung ku, INumberConvertible<double> currency)
		{
			m_ku = ku;
			SchwelleGelb.NumberFormat = currency;
			SchwelleRot.NumberFormat = currency;

			SchwelleGelb.SetDoubleValue(ku.yellowgreen);
			SchwelleRot.SetDoubleValue(ku.redyellow);
		}

		private void SchwelleGelb_ValueValidated(double newvalue)
		{
			double value;
			// The value is re-read from the box instead of taken from the argument, and m_ku
			// changes only when GetDoubleValue reports success.
			if (SchwelleGelb.GetDoubleValue(out value))
				m_ku.yellowgreen = value;
		}

		private void SchwelleRot_ValueValidated(double newvalue)
		{
			double value;
			// Same rule as the yellow box, for redyellow.
			if (SchwelleRot.GetDoubleValue(out value))
				m_ku.redyellow = value;
		}
	}
}
