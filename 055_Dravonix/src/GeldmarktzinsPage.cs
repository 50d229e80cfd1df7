/*
 * Edits the Min, Mod and Max values of a GeldmarktzinsData object in three DoubleBoxes. The
 * constructor loads the boxes from the object. Each box's ValueValidated event then copies the
 * accepted number back into the same field.
 */
using Evdavik.BaseData;
using System.Windows.Forms;

namespace Dravonix
{
    public partial class GeldmarktzinsPage : UserControl
    {
        public GeldmarktzinsPage(IFormOptions form,GeldmarktzinsData data)
        {
            this.InitializeComponent();
            this.Text = "Geldmarktzins";
            m_data = data;
            // With null data the boxes keep their designer state, and later validated entries are
            // not stored anywhere.
            if (m_data != null)
            {
                this.BoxMod.SetDoubleValue(m_data.Mod);
                this.BoxMin.SetDoubleValue(m_data.Min);
                this.BoxMax.SetDoubleValue(m_data.Max);
            }
        }

        /// <summary>
        /// Each validated entry is written straight into the shared data object, when one was given.
        /// </summary>
        private void BoxMax_ValueValidated(double newvalue)
        {
            if (m_data != null)
                m_data.Max = newvalue;
        }

        private void BoxMod_ValueValidated(double newvalue)
        {
            if (m_data != null)
                m_data.Mod = newvalue;
        }

        private void BoxMin_ValueValidated(double newvalue)
        {
            if (m_data != null)
                m_data.Min = newvalue;
        }

        Dravonix.GeldmarktzinsData m_data;
    }
}
