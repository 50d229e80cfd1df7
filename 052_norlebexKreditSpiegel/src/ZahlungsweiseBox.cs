/*
 * Drop-down list of four localized payment intervals, from monthly to yearly, that exchanges its
 * selection as a period length in months; yearly is preselected.
 */
using System.ComponentModel;
using System.Windows.Forms;

namespace norlebex.KreditSpiegel
{
    public class ZahlungsweiseBox : ComboBox
    {
        public ZahlungsweiseBox() : base()
        {
            this.DropDownStyle = ComboBoxStyle.DropDownList;

            Evdavik.ILocalizeString strings = Evdavik.Services._CentralServices.Translator(Evdavik.Central.Instance);
            this.Items.AddRange(new object[] {
												 strings["VC.Monatlich"],
												 strings["VC.Vierteljährlich"],
												 strings["VC.Halbjährlich"],
												 strings["VC.Jährlich"]});
            this.SelectedIndex = 3;
        }


        /// <summary>
        /// Hidden from designer serialization. Setting maps 12 and 0 to yearly, 6 and 3 to their
        /// own entries, and any other value to monthly. Reading maps back, and no selection counts
        /// as 12, so writing 4 reads back 1.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public int PeriodInMonths
        {
            set
            {
                switch (value)
                {
                    case 12:
                        this.SelectedIndex = 3;
                        break;
                    case 6:
                        this.SelectedIndex = 2;
                        break;
                    case 3:
                        this.SelectedIndex = 1;
                        break;
                    case 0:
                        this.SelectedIndex = 3;
                        break;
                    default:
                        this.SelectedIndex = 0;
                        break;
                }
            }
            get
            {
                switch (this.SelectedIndex)
                {
                    case 1:
                        return 3;
                    case 2:
                        return 6;
                    case 3:
                        return 12;
                    case -1:
                        return 12;
                    default:
                        return 1;
                }
            }
        }

    }
}
