/*
 * Describes a distribution whose expected value and absolute spread are held as Cabinet objects
 * rather than numbers. It offers no description or formula text and reports NaN as its
 * expectation. It counts as empty when either Cabinet reports IsNullOrEmpty.
 */
namespace Evdavik.Distribution
{
    public class VerteilungMetaNormal : Illustration
    {
        #region VerteilungMetaNormal
        public VerteilungMetaNormal()
            : base()
        {
        }
        #endregion VerteilungMetaNormal

        #region Description
        public override string Description(Evdavik.Formatting.INumberConvertible<double> currency)
        {
            return string.Empty;
        }
        #endregion Description

        #region HtmlFormula
        public override string HtmlFormula()
        {
            return string.Empty;
        }
        #endregion HtmlFormula

        #region Erwartungswert
        public override double Erwartungswert()
        {
            // NaN propagates through arithmetic, so any sum that includes this expectation also
            // becomes NaN.
            return double.NaN;
        }
        #endregion Erwartungswert

        #region IsEmpty
        public override bool IsEmpty()
        {
            if (ew.IsNullOrEmpty() || DevAbsolute.IsNullOrEmpty())
            { return true; }
            return false;
        }
        #endregion IsEmpty

        #region DevAbsolute
        private Cabinet m_DevAbsolute;
        public Cabinet DevAbsolute
        {
            get { return m_DevAbsolute; }
            // Unlike the numeric distributions, this setter notifies on every assignment, even
            // when the same object is assigned again.
            set { m_DevAbsolute = value; OnPropertyChanged("DevAbsolute"); }
        }
        #endregion DevAbsolute

        #region ew
        private Cabinet m_ew;
        public Cabinet ew
        {
            get { return m_ew; }
            set { m_ew = value; OnPropertyChanged("ew"); }
        }
        #endregion ew
    }
}
