using System;

namespace Evdavik.TimeSeries.Forms
{
    /// <summary>
    /// Essentiell für Skalierbarkeit. 
    /// Verhindert die permanente Live-Simulation und ermöglicht eine spätere 
    /// batch-weise Ausführung.
    /// Versucht eine Standardisierung einzuführen, so dass alle Konfigurationen
    /// funktionieren, ohne sich zu "kennen" (außer der Voraussetzung diese Klasse
    /// zu verwenden).
    /// </summary>
    public class AutomaticPreviewManager
    {
        /// <summary>
        /// Raises AutoPreviewChanged only on a real change, so setting the same value twice fires
        /// nothing.
        /// </summary>
        private bool automaticPreview;

        public event EventHandler ManualPreview;
        public event EventHandler AutoPreviewChanged;

        public bool AutomaticPreview
        {
            get { return automaticPreview; }
            set 
            { 
                if (automaticPreview != value)
                {
                    automaticPreview = value;
                    // The handler is read twice here, so an unsubscription between check and call
                    // could leave it null.
                    if (AutoPreviewChanged != null) AutoPreviewChanged(this, new EventArgs());
                }
            }
        }

        /// <summary>
        /// Fires the manual preview whether or not automatic preview is on.
        /// </summary>
        public void ManualPreviewNow()
        {
            if (ManualPreview != null) ManualPreview(this, new EventArgs());
        }
    }
}
