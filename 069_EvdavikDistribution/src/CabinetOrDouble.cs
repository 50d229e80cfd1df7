/*
 * Holds a cell value that is either a Cabinet or a number. DoubleValue is NaN whenever a cabinet
 * is held, so callers test CabinetValue for null to tell the two apart.
 */
using System;

namespace Evdavik.Distribution
{
    public class CabinetOrDouble
    {
        public int RowIndex { get; private set; }
        private double m_DoubleValue;
        public double DoubleValue
        {
            get
            {
                return m_DoubleValue;
            }
            set
            {
                m_DoubleValue = value;
            }
        }

        public Cabinet CabinetValue;

        public CabinetOrDouble(double value)
        {
            DoubleValue = value;
            CabinetValue = null;
        }
        public CabinetOrDouble(Cabinet value)
        {
            DoubleValue = double.NaN;
            CabinetValue = value;
        }

        /// <summary>
        /// Only a Cabinet or a boxed double is accepted; null, an int or a string throws. RowIndex
        /// is set only by this constructor and stays 0 with the others.
        /// </summary>
        public CabinetOrDouble(object value,int rowindex)
        {
            RowIndex = rowindex;
            if (value is Cabinet)
            {
                CabinetValue = value as Cabinet;
                DoubleValue = double.NaN;
                return;
            }
            if (value is double)
            {
                CabinetValue = null;
                DoubleValue = (double)value;
                return;
            }
            throw new ArgumentException ("not cabinet or double");
        }

    }
}
