/*
 * Edits the parameters of an IllustrateNormalCF through DoubleBox fields: the expected value, the
 * standard deviation as either a relative or an absolute value, skew and kurtosis. SetParameter
 * copies the object's values into the boxes and keeps a reference to the object. Each validated
 * edit then writes straight back to that same object, so there is no separate apply step. Every
 * handler does nothing while no matching parameter object is held.
 */
using Evdavik.Basics;
using Evdavik.Distribution;
using Evdavik.Formatting;
using teldarel.data;
using teldarel.common;
using System;

namespace norlebex.Risiken.Szenario.Verteilung
{

    public partial class EditNormalCF : System.Windows.Forms.UserControl, Evdavik.Distribution.IDistributionControl, Evdavik.ICultureChanged
    {

        public EditNormalCF()
        {
            InitializeComponent();
            ResourceCulture.Handle(this);
            // Relative deviation, skew and kurtosis get fixed formats here, while the expected
            // value and the absolute deviation take their format from the cluster passed to
            // SetParameter.
            StdAbwRelative.NumberFormat = currency.percentoneoptionaldigit;
            Skew.NumberFormat = currency.N2;
            Kurtosis.NumberFormat = currency.N2;
        }
        #region "IDistributionControl"

        public void OnCultureChanged()
        {
            Evdavik.Services._CentralServices.Translator(Evdavik.Central.Instance);
        }

        public void SetParameter(Illustration value, INumberFormatCluster nfc)
        {
            // Any other Illustration type leaves m_param null, so later edits are ignored and the
            // boxes keep their previous contents.
            m_param = value as IllustrateNormalCF;
            if (m_param is object)
            {
                hoehe.NumberFormat          = nfc.Default;
                StdAbwAbsolute.NumberFormat = nfc.Default;
                hoehe.DoubleValue          = m_param.EW;
                StdAbwRelative.DoubleValue = m_param.DevRelative;
                StdAbwAbsolute.DoubleValue = m_param.DevAbsolute;
                // Both radio buttons sit in the same container, so they uncheck each other;
                // setting both keeps them in line with the stored flag.
                RadioAbsolute.Checked = m_param.Absolute;
                RadioRelative.Checked = ! m_param.Absolute;
                Skew.SetDoubleValue( m_param.skew );
                Kurtosis.SetDoubleValue( m_param.kurtosis );
                cur1.Text = nfc.Default.unit();
                cur2.Text = nfc.Default.unit();
            }
        }

        #endregion
        private void hoehe_ValueValidated(double newvalue)
        {
            if (m_param is object)
            {
                m_param.EW = newvalue;
            }
        }

        private void StdAbwRelative_ValueValidated(double newvalue)
        {
            if (m_param is object)
            {
                m_param.DevRelative = newvalue;
                // Checking the relative button raises RadioRelative_CheckedChanged, which sets
                // Absolute to false, so editing a deviation box also selects its mode.
                RadioRelative.Checked = true;
            }
        }

        private void StdAbwAbsolute_ValueValidated(double newvalue)
        {
            if (m_param is object)
            {
                m_param.DevAbsolute = newvalue;
                // This unchecks the relative button, whose handler then sets Absolute to true.
                RadioAbsolute.Checked = true;
            }
        }

        /// <summary>
        /// Only this button has a handler; because the pair is exclusive, it fires on every switch
        /// and reads the other button's state.
        /// </summary>
        private void RadioRelative_CheckedChanged(object sender, EventArgs e)
        {
            if (m_param is object)
            {
                m_param.Absolute = RadioAbsolute.Checked;
            }
        }

        private void Skew_ValueValidated(double newvalue)
        {
            if (m_param is object)
            {
                m_param.skew = newvalue;
            }
        }

        private void Kurtosis_ValueValidated(double newvalue)
        {
            if (m_param is object)
            {
                m_param.kurtosis = newvalue;
            }
        }

    }
}
