using Evdavik.Formatting;
using System.Windows.Forms;

namespace Evdavik.TransferItems {
    /// <summary>
    /// Binds a text control to a share stored as a fraction and shown in percent (0.05 shows
    /// "5.0"); without a format the percent format with one digit is used.
    /// </summary>
    public class TransferPercent : TransferDouble {
        public TransferPercent(Control formitem, object container, string dataitem, INumberConvertible<double> formatstring = null, bool allownegative = false, double? MinValue = null, double? MaxValue = null)
            : base(formitem, container, dataitem, formatstring ?? teldarel.common.currency.percentonedigit, allownegative, MinValue, MaxValue) {
        }
    }

    /// <summary>A double shown but never written back (e.g. a computed sum).</summary>
    public class TransferReadOnlyDouble : TransferDouble {
        public TransferReadOnlyDouble(Control formitem, object container, string dataitem, INumberConvertible<double> formatstring = null)
            : base(formitem, container, dataitem, formatstring) {
            m_readonly = true;
        }
    }

    /// <summary>A share shown in percent but never written back.</summary>
    public class TransferReadonlyPercent : TransferPercent {
        public TransferReadonlyPercent(Control formitem, object container, string dataitem, INumberConvertible<double> formatstring = null, bool allownegative = false)
            : base(formitem, container, dataitem, formatstring, allownegative) {
            m_readonly = true;
        }
    }
}
