/*
 * Predefined two-dimensional double variable whose row and column counts are fixed at
 * construction. Elements are read and written through the two-index indexer, which ignores custom,
 * while the unindexed indexer throws. ValueToString renders each row as a parenthesised comma
 * list, so a 2x2 matrix of ones prints as ((1,1)(1,1)).
 */
using System;
using System.Diagnostics;
using System.Text;
using Evdavik.Algebra.Formatter;
using Evdavik.Compiler;

namespace Evdavik.Algebra.Variables
{
    [DebuggerDisplay("MatrixValue {VariableName} {VariableType} {VariableRank}")]
    public class MatrixValue : IVariable, IVariableDefinition
    {
        protected readonly string m_name;
        /// <summary>
        /// Backing storage; the dimensions never change after construction.
        /// </summary>
        protected readonly double[,] temp;

        // ReSharper disable once SuggestBaseTypeForParameter
        public MatrixValue(string name, int rows, int columns)
        {
            m_name = name;
            temp = new double[rows, columns];
        }

        public bool IsPredefined() => true;

        public bool IsConstant<T>(out T constantvalue) {
            constantvalue = default(T);
            return false;
        }
        public bool IsChangeless() => false;

        public string ToCodeName(LanguageFormatter language) => VariableName;

        public IAttributed Attributes => null;

        public override string ToString()
        {
            return String.Format("{0}={1}", m_name, ValueToString(null));
        }

        public string ValueToString(object custom)
        {
            StringBuilder sb = new StringBuilder("(");
            // One buffer is reused for each row, and every slot is overwritten before joining.
            string[] row=new string[temp.GetLength(1)];
            for (int i = 0; i < temp.GetLength(0); i++)
            {
                for (int j = 0; j < temp.GetLength(1); j++)
                {
                    // Uses the current culture's double formatting.
                    row[j] = temp[i, j].ToString();
                }
                sb.AppendFormat("({0})", String.Join(",", row));
            }
            sb.Append(")");
            return sb.ToString();
        }


        public int[] DimensionLength => new[] {temp.GetLength(0), temp.GetLength(1)};

        public object this[int[] indexes, object custom]
        {
            get { return temp[indexes[0], indexes[1]]; }
            // Only the first two indexes are used. The value must be a boxed double or the cast
            // throws, and out-of-range indexes throw.
            set { temp[indexes[0], indexes[1]] = (double)value; }
        }

        public object this[object custom]
        {
            get { throw new NotSupportedException(); }
            set { throw new NotSupportedException(); }
        }

        public string VariableName => m_name;
        public int VariableRank => 2;
        public Type VariableType => typeof(double);
    }
}
