/*
 * Gives a vector of doubles a matrix view in column-major order, with three layouts: general
 * (rows*columns values), symmetric (one packed triangle) and diagonal (only the diagonal). IndexOf
 * maps a row and column to a buffer slot for the current mode, and the indexer, Swap and
 * SortColumn go through it. The row and column copies, SubMatrix and SuperMatrix step through the
 * buffer with general column-major offsets. The conversion methods rebuild a full rows*rows buffer
 * from the packed data and switch the mode to general.
 */
using System;
using Evdavik.DropZone;

namespace Evdavik.Matrix
{
	public class CFortranMatrix:CFortranVector {
		protected int m_rows;
		protected int m_columns;
		protected matrixmode m_mode;

		public CFortranMatrix() : base() {
			m_rows=0;
			m_columns=0;
			m_mode=matrixmode.general;
		}

		/// <summary>
		/// Symmetric and diagonal sizes depend only on rows; the base Create keeps the old buffer,
		/// and its values, when the length is unchanged.
		/// </summary>
		public void Create(int rows, int columns, matrixmode mode) {
			switch (mode) {
				case matrixmode.general:
					Create(rows*columns);
					break;
				case matrixmode.symmetric:
					Create (rows*(rows+1)/2);
					break;
				case matrixmode.diagonal:
					Create (rows);
					break;
			}
			m_rows = rows;
			m_columns = columns;
			m_mode = mode;
		}

		public int Rows { get { return m_rows; } }
		public int Columns { get { return m_columns; } }
		public matrixmode Mode { get { return m_mode; } }

		public double this[int row, int column] {
			get {
				// Off-diagonal reads of a diagonal matrix return 0 without touching the buffer.
				if (m_mode==matrixmode.diagonal && row!=column) return 0;
				return m_data[IndexOf(row,column)];
			}
			set {
				if (m_mode==matrixmode.diagonal && row!=column)
					throw new InvalidOperationException("setting nondiagonal value of diagonal matrix");
				m_data[IndexOf(row,column)]=value;
			}
		}
		public void Swap(int x1, int y1, int x2, int y2) {
			if (m_mode == matrixmode.diagonal)
			{
				throw new InvalidOperationException("Swap in Diagonal Matrix");
			}
			int n1 = IndexOf(x1, y1);
			int n2 = IndexOf(x2, y2);
			double t = m_data[n1]; m_data[n1]=m_data[n2]; m_data[n2]=t;
		}


		/// <summary>
		/// Reads with general offsets; from a 4x4, rowoffset 1, coloffset 2, 2x2 copies slot
		/// (2*4+1)=9, element (1,2), into slot 0. The mode is left as it was.
		/// </summary>
		public unsafe void SubMatrix(int rowoffset, int coloffset, int newRows, int newColumns) {
			double[] _newdata = new double[newRows*newColumns];
			fixed (double* pnewdata=_newdata) {
				double* p=pnewdata;
				for (int jx=0; jx<newColumns; jx++) {
					for (int ix=0; ix<newRows; ix++) {
						*p=m_data[(jx+coloffset)*m_rows+ix+rowoffset];
						p++;
					}
				}
			}
			this.m_data = _newdata;
			this.m_rows = newRows;
			this.m_columns = newColumns;
		}
		/// <summary>
		/// Old element (ix,jx) lands at (ix+rowoffset, jx+coloffset) in a buffer newRows tall;
		/// every other slot stays 0. The mode is left as it was.
		/// </summary>
		public unsafe void SuperMatrix(int rowoffset, int coloffset, int newRows, int newColumns) {
			double[] _newdata = new double[newRows*newColumns];
			fixed (double* pdata=m_data) {
				double* p=pdata;
				// loop over old matrix
				for (int jx=0; jx<m_columns; jx++) {
					for (int ix=0; ix<m_rows; ix++) {
						_newdata[(jx+coloffset)*newRows+ix+rowoffset]=*p;
						p++;
					}
				}
			}
			this.m_data = _newdata;
			this.m_rows = newRows;
			this.m_columns = newColumns;
		}

		/// <summary>
		/// Reads through the indexer while the mode is still symmetric, so (i,j) and (j,i) take the
		/// same packed value; the mode switches only after the copy.
		/// </summary>
		public unsafe void SymmetricToGeneral() {
			double[] _newdata = new double[m_rows*m_rows];
			fixed (double* newbase=_newdata) {
				double* p=newbase;
				for (int j=0; j<m_columns; j++) {
					for (int i=0; i<m_rows; i++) {
						*p++=this[i,j];
					}
				}
			}
			this.m_data=_newdata;
			this.m_mode=matrixmode.general;
		}
		public unsafe void TriangularToGeneral() {
			double[] _newdata = new double[m_rows*m_rows];
			fixed (double* newbase=_newdata) {
				double* p=newbase;
				for (int j=0; j<m_columns; j++) {
					for (int i=0; i<m_rows; i++) {
						// Only entries on or below the diagonal are kept; those above become 0.
						if (j<=i) {
							*p++=this[i,j];
						} else {
							*p++=0;
						}
					}
				}
			}
			this.m_data=_newdata;
			this.m_mode=matrixmode.general;
		}

		/// <summary>
		/// Symmetric storage packs the lower triangle row by row; for (1,2) or (2,1) both give
		/// 2*3/2+1 = 4. Diagonal returns slot x for x==y and 0 otherwise, and an unmatched mode
		/// also returns 0.
		/// </summary>
		protected internal int IndexOf(int x, int y) {
			switch (m_mode) {
				case matrixmode.general:
					return x+m_rows*y;
				case matrixmode.diagonal:
					return (x==y)?x:0;
				case matrixmode.symmetric:
					return (x<y) ? y*(y+1)/2+x  : x*(x+1)/2+y;
			}
			return 0;
		}

		public void SetColumn(int column, double[] d) {
			// A column is Rows consecutive slots starting at its first element, so one block copy
			// moves it.
			Array.Copy(d, 0, m_data, IndexOf(0, column), Rows);
		}

		public void GetColumn(int column, double[] d) {
			Array.Copy(m_data, IndexOf(0, column), d, 0, Rows);
		}

		public void SetRow(int row, double[] d) {
			int i=0;
			// The row parameter is reused as the running slot: row r of column c sits at r +
			// c*Rows.
			while (i<Columns) {
				m_data[row]=d[i];
				i++;
				row+=Rows;
			}
		}
		public void GetRow(int row, double[] d) {
			int i=0;
			while (i<Columns) {
				d[i]=m_data[row];
				i++;
				row+=Rows;
			}
		}

		public unsafe void SetColumn(int column, double* d) {
			fixed (double* n=&m_data[IndexOf(0,column)]) {
				// Copies Rows doubles between the pinned column start and the caller's pointer.
				MatrixFunctions.memcpy(n, d, Rows);
			}
		}
		public unsafe void GetColumn(int column, double* d) {
			fixed (double* n=&m_data[IndexOf(0,column)]) {
				MatrixFunctions.memcpy(d, n, Rows);
			}
		}
		public unsafe void SetRow(int row, double* d) {
			int i=0;
			while (i<Columns) {
				m_data[row]=*d;
				i++;
				row+=Rows;
				d++;
			}
		}
		public unsafe void GetRow(int row, double* d) {
			int i=0;
			while (i<Columns) {
				*d=m_data[row];
				i++;
				row+=Rows;
				d++;
			}
		}
		public unsafe void SortColumn(int column, int[] lfdNr) {
			fixed (double* pcol = &m_data[IndexOf(0,column)]) {
				fixed (int* plfd=lfdNr) {
					// Both spans are given by their last element, not one past it, each Rows long,
					// so lfdNr is expected to hold at least Rows entries.
					Evdavik.DropZone.Summary.double_quicksort_keys(pcol, pcol+this.Rows-1, plfd, plfd+this.Rows-1);
				}
			}
		}
		public unsafe void FillRandom(Random Rnd) {
			int n = Length;
			fixed (double* d=m_data) {
				double* p=d;
				while (n>0) {
					*p=Rnd.NextDouble();
					p++;
					n--;
				}
			}
		}
		public void FillRandom() {
			this.FillRandom(new Random());
		}
	}
}
