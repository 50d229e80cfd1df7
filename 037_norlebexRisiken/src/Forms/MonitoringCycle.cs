/*
 * Lets the user pick a monitoring cycle from eight radio buttons and a date of the last
 * monitoring, exposing both as properties. It raises PropertyChanged with "Zyklus" when a radio
 * button is clicked and with "Date" after the date picker is validated.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;

using Evdavik;
using Evdavik.BaseCtrl;
using Evdavik.Basics;
using Evdavik.Services;

namespace norlebex.Risiken.Forms
{
	public partial class MonitoringCycle : UserControl, INotifyPropertyChanged, ICultureChanged
	{
		protected RadioCollection<int> m_zyklus;

		public event PropertyChangedEventHandler PropertyChanged;
		
		public MonitoringCycle()
		{
			this.InitializeComponent();
			ResourceCulture.Handle(this);

			// Each button carries a day count, 720 for "Zwei Jahre" down to 1 for "Tag"; the last
			// button carries -1. Zyklus reads and sets the value of the checked button.
			m_zyklus = new RadioCollection<int>(true);
			m_zyklus.add(Zyklus1, 720);
			m_zyklus.add(Zyklus2, 360);
			m_zyklus.add(Zyklus3, 180);
			m_zyklus.add(Zyklus4, 90);
			m_zyklus.add(Zyklus5, 30);
			m_zyklus.add(Zyklus6, 7);
			m_zyklus.add(Zyklus7, 1);
			m_zyklus.add(Zyklus8, -1);
			m_zyklus.clicked += this.zyklus_clicked;
		}
		private void zyklus_clicked()
		{
			if (PropertyChanged != null)
			{
				PropertyChanged( this, new PropertyChangedEventArgs("Zyklus"));
			}
		}
		public void OnCultureChanged()
		{
			ILocalizeString Loc = _CentralServices.Translator( Central.Instance );
			Zyklus1.Text = Loc["Risiko.Zyklus720"];
			Zyklus2.Text = Loc["Risiko.Zyklus360"];
			Zyklus3.Text = Loc["Risiko.Zyklus180"];
			Zyklus4.Text = Loc["Risiko.Zyklus90"];
			Zyklus5.Text = Loc["Risiko.Zyklus30"];
			Zyklus6.Text = Loc["Risiko.Zyklus7"];
			Zyklus7.Text = Loc["Risiko.Zyklus1"];
			Zyklus8.Text = Loc["Risiko.Zyklus0"];
			LZyklus.Text = Loc["Ueb.Zyklus"];
			LDatum.Text = Loc["Ueb.Datum"];
		}

		public int Zyklus
		{
			get {
				return m_zyklus.check;
			}
			set {
				m_zyklus.check = value;
			}
		}
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),Browsable(false)]
		public DateTime Date
		{
			get {
				// An unchecked picker maps to a DateTime of zero ticks and back; setting new
				// DateTime(0) unchecks it, while any other value checks it and shows that value.
				if( LetzteUeberwachung.Checked ) return LetzteUeberwachung.Value;
				else return new DateTime(0);
			}
			set {
				if( value.Ticks == 0L ) LetzteUeberwachung.Checked = false;
				else {
					LetzteUeberwachung.Checked = true;
					LetzteUeberwachung.Value = value;
				}
			}
		}

		private void LetzteUeberwachung_Validated(object sender, EventArgs e)
		{
			// Raised only after validation, not on each change of the picker's value.
			if (PropertyChanged != null)
			{
				PropertyChanged( this, new PropertyChangedEventArgs("Date"));
			}
		}
	}
}
