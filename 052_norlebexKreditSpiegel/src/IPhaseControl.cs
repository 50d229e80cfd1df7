/*
 * Contract for a dockable control that edits a KreditPhase, takes a start date, and raises
 * DurationChanged.
 */
using Evdavik;
using System.Windows.Forms;

namespace norlebex.KreditSpiegel
{
    public interface IPhaseControl
    {
        event DurationChangedEventHandler DurationChanged;

        KreditPhase Phase { get; set; }

        DockStyle Dock { get; set; }

        void SetErrorProvider(ErrorProvider ep);

        void SetStart(System.DateTime start);
    }
}
