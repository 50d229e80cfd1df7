/*
 * Stores a two-dimensional bit grid as one BitArrayList per column, with BitCube and Bit4D
 * stacking such grids by extra indexes. Column queries go straight to that column's list, while
 * row queries scan every column at the given row. Or and IntersectsWith place a second matrix at a
 * column and row offset to merge or test overlap, and the text properties render rows for display.
 */
using System;
using System.Collections.Generic;
using System.Text;


namespace Evdavik.Matrix
{
	public class BitMatrix
	{
		protected readonly int m_rows;
		protected readonly int m_columns;
		/// <summary>
		/// Column-major storage: columns[c] holds the bits of column c, indexed by row.
		/// </summary>
		private readonly BitArrayList[] columns;

		public BitMatrix(int rows, int columns)
		{
			this.columns = new BitArrayList[columns];
			for (int i = 0; i < columns; i++) {
				this.columns[i] = new BitArrayList(rows, false);
			}
			this.m_columns = columns;
			this.m_rows = rows;
		}

		public int RowCount { get { return m_rows; } }
		public int ColumnCount { get { return m_columns; } }

		public bool this[int row, int column] {
			get { return columns[column][row]; }
			set { columns[column][row] = value; }
		}

		public int BitsPerColumn(int column) {
			return columns[column].Trues;
		}
		/// <summary>
		/// Rows have no storage of their own, so this and the other row members below cost one
		/// lookup per column.
		/// </summary>
		public int BitsPerRow(int row)
		{
			int bits=0;
			for (int i = 0; i < m_columns; i++ ) {
				if (columns[i][row]) bits++;
			}
			return bits;
		}

		public IEnumerable<int> TruesPerColumn(int column) {
			return columns[column].TrueIndexes;
		}
		public IEnumerable<int> TruesPerRow(int row) {
			for (int i = 0; i < m_columns; i++) {
				if (columns[i][row])
					yield return i;
			}
		}

		public BitArrayList Column(int column) {
			return columns[column];
		}

		public BitArrayList Row(int row) {
			BitArrayList pmask = new BitArrayList(m_columns, false);
			for (int i = 0; i < m_columns; i++ ) {
				if (columns[i][row])
					pmask[i] = true;
			}
			return pmask;
		}

		public string MatrixText {
			get {
				// Each row takes m_columns characters plus a newline; a 2x3 matrix gives 2*(3+1) =
				// 8 characters.
				char[] buf = new char[m_rows * (m_columns+1)];
				int pbuf = 0;

				for (int i = 0; i < m_rows; i++) {
					for (int j = 0; j < m_columns; j++) {
						buf[pbuf++] = this[i, j] ? '1' : '0';
					}
					buf[pbuf++] = '\n';
				}
				return new string(buf);
			}
		}

		public string SparseMatrixText {
			get {
				StringBuilder sb = new StringBuilder();
				for (int i = 0; i < m_rows; i++) {
					// The row index is right-aligned in four characters, so row 3 with bits in
					// columns 0 and 5 prints as "   3:[0,5]".
					sb.AppendFormat("{0,4:0}:[{1}]\n", i, string.Join(",", this.TruesPerRow(i)));
				}
				return sb.ToString();
			}
		}

		/// <summary>
		/// Returns a new matrix big enough for both; with this 3x3 and other 2x2 at xoffset 2,
		/// yoffset 1, the result is max(3,1+2)=3 rows by max(3,2+2)=4 columns.
		/// </summary>
		public BitMatrix Or(BitMatrix other, int xoffset, int yoffset) {
			BitMatrix om = new BitMatrix(Math.Max(m_rows, other.m_rows + yoffset),
											Math.Max(m_columns, other.m_columns + xoffset));
			for (int i = 0; i < m_rows; i++) {
				for (int j = 0; j < m_columns; j++) {
					if (this[i, j]) {
						om[i, j] = true;
					}
				}
			}
			for (int i2 = 0; i2 < other.m_rows; i2++) {
				for (int j2 = 0; j2 < other.m_columns; j2++) {
					if (other[i2, j2]) {
						om[i2 + yoffset, j2 + xoffset] = true;
					}
				}
			}
			return om;
		}

		public bool IntersectsWith(BitMatrix other, int xoffset, int yoffset) {
			System.Drawing.Rectangle r1 = new System.Drawing.Rectangle(0, 0, m_columns, m_rows);
			// Rectangle X and Width hold columns and Y and Height hold rows; Intersect leaves an
			// empty rectangle when the two do not overlap.
			r1.Intersect(new System.Drawing.Rectangle(xoffset, yoffset, other.m_columns, other.m_rows));

			if (r1.Width == 0 || r1.Height==0) return false;
			// ok, nun wirds lahm,
			for (int i = r1.Top; i < r1.Top + r1.Height; i++) {
				// With this 4x4 and other 3x3 at offset (2,2), the overlap is rows and columns
				// 2..3, compared against other's rows and columns 0..1.
				for (int j = r1.Left; j < r1.Left + r1.Width; j++) {
					if (this[i, j] && other[i - yoffset, j - xoffset])
						return true;
				}
			}
			return false;
		}
	}

	public class BitCube
	{
		private readonly BitMatrix[] m_matrices;

		public BitCube(int x, int y, int z) {
			m_matrices = new BitMatrix[z];
			for (int i = 0; i < z; i++) {
				// Each level is built as BitMatrix(x, y), so x is the row index and y the column
				// index within a level.
				m_matrices[i] = new BitMatrix(x, y);
			}
		}

		public bool this[int x, int y, int z] {
			get { return m_matrices[z][x, y]; }
			set { m_matrices[z][x, y] = value; }
		}

		public BitMatrix Level(int z) {
			return m_matrices[z];
		}
	}

	public class Bit4D
	{
		private readonly BitMatrix[,] m_matrices;

		public Bit4D(int x, int y, int z, int a) {
			m_matrices = new BitMatrix[z, a];
			for (int i = 0; i < z; i++) {
				for (int j = 0; j < a; j++ ) {
					// A z-by-a grid of levels, each one BitMatrix(x, y) with x as row and y as
					// column.
					m_matrices[i, j] = new BitMatrix(x, y);
				}
			}
		}

		public bool this[int x, int y, int z, int a] {
			get { return m_matrices[z, a][x, y]; }
			set { m_matrices[z, a][x, y] = value; }
		}
	}
}
