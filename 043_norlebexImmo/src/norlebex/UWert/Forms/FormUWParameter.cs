/*
 * A panel for valuation parameters. SetDocument copies values from a UWDocument into the
 * growth-rate box, the checkbox and four child boxes.
 */
using System.ComponentModel;
using System.Windows.Forms;
using norlebex.UWert.Forms;

namespace norlebex.UWert.Forms
{
    public partial class FormUWParameter : UserControl
    {
        public FormUWParameter()
        {
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();
        }

        /// <summary>
        /// The SEQ and risk-profile boxes are shown or hidden by static switches on
        /// UnternehmenswertParameter, read on every call; the WACC box gets letzter() of the annual
        /// statements, the simulation box erster() of the plans.
        /// </summary>
        public void SetDocument(UWDocument uw, EKKMethods ekk, FKKMethods fkk)
        {
            wachstumsrate2.SetPercentValue(uw.Wachstum.WachstumsrateUmsatz2);
            boxWACC1.SetData(uw, uw.Jahresabschluesse.letzter(), uw.Currency, ekk, fkk);
            formSEQ1.SetData(uw.UWParameter, uw.Currency);
            formSEQ1.Visible = UnternehmenswertParameter.UseSAQ;
            boxSimulation1.SetData(uw.UWParameter, uw.Planungen.erster());
            TVVerkaufen.Checked = uw.UWParameter.TVVerkauf;
            BoxRisikoprofil1.SetData(uw.UWParameter.Risikoprofil, uw);
            BoxRisikoprofil1.Visible = UnternehmenswertParameter.UseRisikoprofil;
        }
    }
}
