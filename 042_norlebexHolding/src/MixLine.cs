using System.Windows.Forms;

namespace teldarel.MJPlanung
{
    /// <summary>
    /// A line of a mix editor bound to one instrument (RFMixControl.OnModified re-reads a changed line).
    /// </summary>
    public class MixLine : UserControl
    {
        public object Instrument { get; set; }

        /// <summary>Binds the line to <paramref name="instrument"/>.</summary>
        public virtual void GetData(object instrument) { Instrument = instrument; }
    }
}
