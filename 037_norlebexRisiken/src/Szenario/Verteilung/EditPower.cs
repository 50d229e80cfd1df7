/*
 * Shows and edits the Alpha and Theta of an IllustrateGamma in two DoubleBox fields. SetParameter
 * loads the values and keeps the object, and each validated edit writes back to it directly.
 */
using Evdavik.Basics;
using Evdavik.Distribution;
using teldarel.data;
using teldarel.common;
using Evdavik.Services;

namespace norlebex.Risiken.Szenario.Verteilung
{

    public partial class EditPower : System.Windows.Forms.UserControl, Evdavik.Distribution.IDistributionControl, Evdavik.ICultureChanged
    {

        public EditPower()
        {
            InitializeComponent();
            ResourceCulture.Handle(this);
        }
        #region "IDistributionControl"

        public void OnCultureChanged()
        {
            var Translate = _CentralServices.Translator(Evdavik.Central.Instance);
            LPowerAlpha .Text = Translate[ "Verteilung.Power.Alpha" ];
            LPowerTheta .Text = Translate[ "Verteilung.Power.Theta" ];
        }

        public void SetParameter(Illustration value, INumberFormatCluster currency)
        {
            // Any other Illustration type leaves m_param null, so the handlers below ignore edits.
            m_param = value as IllustrateGamma;
            if (m_param is object)
            {
                // Both boxes use the cluster's default format, as the expected value does in the
                // normal editor.
                LPowerAlpha.NumberFormat = currency.Default;
                LPowerTheta.NumberFormat = currency.Default;
                LPowerAlpha.DoubleValue = m_param.Alpha;
                LPowerTheta.DoubleValue = m_param.Theta;
            }
        }

        #endregion
        /// <summary>
        /// InitializeComponent gives this box an exclusive lower bound of 0, so only values above
        /// zero are configured to pass.
        /// </summary>
        private void Theta_ValueValidated(double newvalue)
        {
            if (m_param is object)
            {
                m_param.Theta = newvalue;
            }
        }

        private void Alpha_ValueValidated(double newvalue)
        {
            if (m_param is object)
            {
                m_param.Alpha = newvalue;
            }
        }
    }
}
