/*
 * Contract for a Windows Forms editor bound to a BaseInstrument and its BaseKredit, exposing its
 * Control.
 */
using Evdavik;
// using Evdavik.Instruments;
using System.Windows.Forms;

namespace norlebex.KreditSpiegel
{
    public interface IInstrumentControl
    {
        BaseInstrument instrument { get; set; }

        BaseKredit Kredit { get; set; }

        Control Control();

        void SetErrorProvider(ErrorProvider ep);
    }
}
