/*
 * Base control for distribution editors: it registers itself for culture changes when built and
 * binds a parameter set to m_binder with the given number formats.
 */
using System.Windows.Forms;
using Evdavik.Basics;
using Evdavik.Destiny;

namespace Evdavik.Distribution
{
    public class EditControl : UserControl, IDistributionControl, ICultureChanged
    {
        protected teldarel.common.FormattedBinder m_binder = null;

        public EditControl()
        {
            ResourceCulture.Handle(this);
        }

        public virtual void OnCultureChanged()
        {
        }

        public virtual void SetParameter(Illustration value, teldarel.common.NumberFormatCluster nfc)
        {
            // m_binder starts as null here, so a subclass must assign it before SetParameter is
            // called.
            m_binder.SetFormats(nfc);
            m_binder.DataSource = value;
        }
    }
}
