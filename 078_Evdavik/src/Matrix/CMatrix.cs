/*
 * Dense matrix arithmetic over a column-major double buffer: products, sums, differences,
 * inversion, Cholesky factorisation, Jacobi eigen-decomposition, covariance and text output. The
 * public CMatrix methods check mode and shape first. Square general operands are pinned and their
 * raw pointers handed to MatrixFunctions. Other combinations, including diagonal or symmetric
 * operands, go through the two-index indexer. Most results go into a target that is first resized
 * with Create, so a target that is also an operand is deep-copied first. The in-place pointer
 * routines instead rebuild one row or column at a time in a scratch vector.
 */
using System;
using System.Collections.Generic;
using Evdavik.Destiny;
using System.Text;

namespace Evdavik.Matrix
{
	public class CMatrix : CFortranMatrix
	{
		/// <summary>
		/// Computes rows start..stop of matrix × second in place, one row at a time. Several
		/// instances over disjoint row ranges can run at once because each has its own temp and
		/// writes only its own rows. second is read as contiguous columns of matrix.Columns
		/// elements, so it must be square of that size.
		/// </summary>
		public class MatrixMultiplier : BackgroundWorker
		{
			private double[] temp;
			private CMatrix matrix;
			private CMatrix second;
			private int columns, rows, start, stop;

			public MatrixMultiplier(CMatrix matrix, CMatrix second, int Start, int Length)
			{
				this.matrix = matrix;
				this.columns = matrix.Columns;
				this.temp = new double[columns];
				this.second = second;
				this.start = Start;
				this.rows = matrix.Rows;
				// Clamped so the last range ends at the final row: with 10 rows and Length 3,
				// Start 9 gives stop 9, and a Start past the last row gives stop < start, so Work
				// does nothing.
				this.stop = Math.Min(Start + Length - 1, matrix.Rows - 1);
			}

			public override unsafe void Work(object state)
			{
				for (int i = start; i <= stop; i++)
				{
					// &matrix.Buf[i] is element (i,0) in column-major storage, so stepping by rows
					// from it walks along row i.
					fixed (double* pMatrix = &matrix.Buf[i], pSecond = second.Buf, pTemp = temp)
					{
						// copy column i to temp
						{
							// Row i is saved to temp first because the loop below overwrites it
							// while every output entry still needs the whole original row.
							double* pcolumn = pMatrix, ptemp = pTemp;
							for (int j = columns; j > 0; j--)
							{
								*ptemp++ = *pcolumn;
								pcolumn += rows;
							}
						}

						// copy the column-multiple to the result
						{
							double* psecond = pSecond, pcolumn = pMatrix, prow;
							double dTemp;

							// Each j produces entry (i,j), the dot product of temp with column j
							// of second; psecond reaches that column by running on contiguously
							// from the previous one.
							for (int j = columns; j > 0; j--)
							{
								dTemp = 0.0;
								prow = pTemp;

								for (int k = columns; k > 0; k--)
								{
									dTemp += *prow++ * *psecond++;
								}

								*pcolumn = dTemp;
								pcolumn += rows;
							}
						}
					}
				}

				// Signals completion through DoneEvent once every assigned row has been written.
				DoneEvent.Set();
			}

			/// <summary>
			/// Same computation through GetRow and the indexers instead of pointers; it does not
			/// set DoneEvent.
			/// </summary>
			public void Work1(object state)
			{
				for (int i = start; i <= stop; i++)
				{
					matrix.GetRow(i, temp);

					for (int j = 0; j < columns; j++)
					{
						double k = 0.0;

						for (int n = 0; n < columns; n++)
						{
							k += temp[n] * second[n, j];
						}

						matrix[i, j] = k;
					}
				}
			}
		}

		/// <summary>
		/// r = a·b for general matrices: r is recreated as a.Rows × b.Columns, then the pointer
		/// routine fills it in storage order.
		/// </summary>
		public static unsafe void gmprd(CMatrix a, CMatrix b, CMatrix r)
		{
			r.Create(a.Rows, b.Columns, matrixmode.general);
			fixed (double* A = a.Buf, B = b.Buf, R = r.Buf)
				MatrixFunctions.gmprd(A, B, R, a.Rows, a.Columns, b.Columns);
		}


		/// <summary>
		/// Picks the product path by mode: two diagonals multiply element-wise into a diagonal
		/// result, two generals use gmprd, and any other mix goes through the indexers.
		/// </summary>
		public static void mprd(CMatrix a, CMatrix b, CMatrix r)
		{
			if (a.Mode == matrixmode.diagonal && b.Mode == matrixmode.diagonal)
			{
				r.Create(a.Rows, b.Columns, matrixmode.diagonal);

				// The product of two diagonal matrices is diagonal with entries a_ii·b_ii, so the
				// single index is enough.
				for (int i = 0; i < a.Rows; i++)
					r[i] = a[i] * b[i];
			}
			else
			{
				if (a.Mode == matrixmode.general && b.Mode == matrixmode.general)
					gmprd(a, b, r);
				else
				{
					r.Create(a.Rows, b.Columns, matrixmode.general);

					// k walks r in storage order: j is the outer loop, so consecutive k values run
					// down column j, matching the column-major layout.
					for (int j = 0, k = 0; j < b.Columns; j++)
						for (int i = 0; i < a.Rows; i++, k++)
						{
							r[k] = 0.0;

							for (int l = 0; l < a.Columns; l++)
								r[k] += a[i, l] * b[l, j];
						}
				}
			}
		}
		// Performs an in-place Cholesky decomposition of the packed symmetric
		// matrix <a>.
		public static unsafe void mfsd(CMatrix a, double eps, out int ier)
		{
			int n = a.Rows;
			double dii = 0;
			double eeps, value;

			fixed (double* ptr = a.Buf)
			{
				int i, j, k;
				double* a1, a1i, a2a, a21;
				// a holds the upper triangle packed column by column, so the diagonal of column k
				// sits at index k(k+3)/2 (0, 2, 5, …) and entry (k,i) for i ≥ k at i(i+1)/2 + k;
				// the factor U with A = UᵀU overwrites it.
				a1 = ptr;

				ier = 0;

				// Example: packed [4, 2, 3] for [[4,2],[2,3]] becomes [2, 1, √2], since 2² = 4,
				// 2·1 = 2 and 1² + √2² = 3.
				for (k = 0; k < n; )
				{
					a1i = a1;
					// eeps is the loss-of-significance threshold, relative to the original
					// diagonal entry of column k.
					eeps = Math.Abs(eps * (*a1));

					for (i = k; i < n; )
					{
						value = 0.0;

						// Subtracts the dot product of the already-factored parts of columns k and
						// i above row k; a21 and a2a step back through rows k-1 down to 0.
						if (k > 0)
						{
							a21 = a1 - 1;
							a2a = a1i - 1;

							for (j = k; j > 0; j--)
								value += (*a21--) * (*a2a--);
						}

						value = *a1i - value;

						if (i == k)
						{
							// A pivot at or below eeps but still positive is accepted, and ier
							// records k while it is still zero or below; a non-positive pivot
							// stops with ier = -1 and leaves a partly overwritten.
							if (value <= eeps)
							{
								if (value > 0.0)
								{ // Matrix not strongly positive definite
									if (ier <= 0)
										ier = k;
								}
								else
								{
									ier = -1;
									return;
								} // Matrix not positive definite
							}

							dii = Math.Sqrt(value);
							(*a1) = dii;
							// The reciprocal of the new diagonal is kept to scale the rest of row
							// k in the following passes over i.
							dii = 1.0 / dii;
						}
						else
							*a1i = value * dii;

						// Moves to (k, i+1): the next column starts i+1 places further on in
						// packed storage.
						a1i += (i = i + 1);
					}

					// The next diagonal lies old k + 2 elements further on.
					a1 += (k = k + 1) + 1;
				}
			}
		}


		/// <summary>
		/// Adds matrix element-wise over this buffer's Length, so matrix must store at least that
		/// many elements in the same layout and mode.
		/// </summary>
		public unsafe void Add(CMatrix matrix)
		{
			int total = Length;

			fixed (double* pthis = Buf, pmatrix = matrix.Buf)
			{
				double* _this = pthis, _matrix = pmatrix;

				while (total-- > 0)
					*_this++ += *_matrix++;
			}
		}

		// C = A + B
		public unsafe void Add(CMatrix matrix1, CMatrix matrix2)
		{
			// Shape and mode come from matrix1; matrix2 is read over the same Length, so it must
			// match matrix1's storage layout.
			Create(matrix1.Rows, matrix1.Columns, matrix1.Mode);

			fixed (double* pmatrix1 = matrix1.Buf, pmatrix2 = matrix2.Buf, pthis = this.Buf)
			{
				double* p1 = pmatrix1, p2 = pmatrix2, pthis1 = pthis;
				int size = Length;

				while (size-- > 0)
					*pthis1++ = *p1++ + *p2++;
			}
		}

		/// <summary>
		/// r = a - b element-wise. r is recreated only when it is neither operand, so a caller can
		/// subtract in place into a or b.
		/// </summary>
		public static unsafe void gmsub(CMatrix a, CMatrix b, CMatrix r)
		{
			if (b != r && a != r)
				r.Create(a.Rows, a.Columns, a.Mode);

			fixed (double* A = a.Buf, B = b.Buf, R = r.Buf)
			{
				double* pa = A, pb = B, pr = R;
				int length = a.Length;

				while (length-- > 0)
					*pr++ = *pa++ - *pb++;
			}
		}

		// this = A - B
		public unsafe void Sub(CMatrix matrix1, CMatrix matrix2)
		{
			Create(matrix1.Rows, matrix1.Columns, matrix1.Mode);

			fixed (double* pmatrix1 = matrix1.Buf, pmatrix2 = matrix2.Buf, pthis = this.Buf)
			{
				double* p1 = pmatrix1, p2 = pmatrix2, pthis1 = pthis;
				int size = Length;

				while (size-- > 0)
					*pthis1++ = *p1++ - *p2++;
			}
		}

		public unsafe void Sub(CMatrix matrix)
		{
			int total = Length;

			fixed (double* pthis = Buf, pmatrix = matrix.Buf)
			{
				double* _this = pthis, _matrix = pmatrix;

				while (total-- > 0)
					*_this++ -= *_matrix++;
			}
		}

		public void SetIdentity(double scalar)
		{
			SetScalar(0.0);

			for (int i = 0; i < Rows; i++)
				this[i, i] = scalar;
		}

		public void AddIdentity(double scalar)
		{
			for (int i = 0; i < Rows; i++)
				this[i, i] += scalar;
		}

		public void SubIdentity(double scalar)
		{
			for (int i = 0; i < Rows; i++)
				this[i, i] -= scalar;
		}

		/// <summary>
		/// r = aᵀ·b, sized a.Columns × b.Columns; a and b must have the same number of rows.
		/// </summary>
		public static unsafe void gtprd(CMatrix a, CMatrix b, CMatrix r)
		{
			r.Create(a.Columns, b.Columns, matrixmode.general);

			fixed (double* A = a.Buf, B = b.Buf, R = r.Buf)
				MatrixFunctions.gtprd(A, B, R, a.Rows, a.Columns, b.Columns);
		}


		/// <summary>
		/// a = a·b in place; these wrappers pass a.Columns as the common size, so both matrices
		/// must be square of that size.
		/// </summary>
		public static unsafe void gmprd_mult_right(CMatrix a, CMatrix b)
		{
			fixed (double* A = a.Buf, B = b.Buf)
				MatrixFunctions.gmprd_mult_right(A, B, a.Columns);
		}

		/// <summary>
		/// a = b·a in place.
		/// </summary>
		public static unsafe void gmprd_mult_left(CMatrix a, CMatrix b)
		{
			fixed (double* A = a.Buf, B = b.Buf)
				MatrixFunctions.gmprd_mult_left(A, B, a.Columns);
		}

		/// <summary>
		/// Jacobi threshold diagonalisation of the symmetric matrix a. Rotations drive its
		/// off-diagonal entries toward zero, leaving the eigenvalues on a's diagonal. The rotations
		/// accumulate in r, whose columns become the matching eigenvectors. a is overwritten.
		/// </summary>
		public static unsafe void eigen(CMatrix a, CMatrix r)
		{
			double off, eps;
			double g, sinx, cosx, sincos, sinx2, cosx2, cosx2sq, h, pstep, cs, oldg;
			int i, i1, ip;
			bool skip;
			int rows = a.Rows;

			r.Create(rows, rows, matrixmode.general);

			fixed (double* pr = r.Buf)
			{
				double* pr1 = pr;

				// create identity
				for (i = 0; i < rows; i++)
					for (i1 = 0; i1 < rows; i1++)
						*pr1++ = ((i1 == i) ? 1.0 : 0.0);
			}

			// compute norm
			off = 0.0;

			fixed (double* pa = a.Buf)
			{
				double* pa1 = pa;

				// Reads a's buffer as a packed triangle with i1+1 entries per column and sums the
				// squares of its off-diagonal entries. Doubling counts the mirrored half, so off
				// is the Frobenius norm of the whole off-diagonal part.
				for (i1 = 0; i1 < rows; i1++)
					for (i = 0; i <= i1; i++)
					{
						if (i1 != i)
							off += (*pa1) * (*pa1);

						pa1++;
					}

				// If the matrix is already diagonal, no rotation runs, r stays the identity and
				// only the sort below applies.
				if (off > 0)
				{
					off = Math.Sqrt(2.0 * off);
					// Each outer pass divides the threshold g by rows, until g falls to eps, which
					// is 1e-6 of the initial off-diagonal norm divided by rows.
					eps = off * 1e-6 / rows;
					g = off;

					do
					{
						g /= rows;

						// Sweeps repeat at the same threshold until a full sweep finds no
						// |a[i,ip]| ≥ g.
						do
						{
							skip = false;

							for (i = 0; i < rows - 1; i++)
								for (ip = i + 1; ip < rows; ip++)
									if (Math.Abs(a[i, ip]) >= g)
									{
										skip = true;
										h = 0.5 * (a[i, i] - a[ip, ip]);
										// sinx is sin 2θ for the angle θ that zeroes a[i,ip]; the
										// half-angle step then gives cosx = sin θ and cosx2 = cos
										// θ.
										sinx = -a[i, ip] / Math.Sqrt(a[i, ip] * a[i, ip] + h * h);

										if (h < 0.0) sinx = -sinx;

										cosx = sinx / Math.Sqrt(2.0 * (1.0 + Math.Sqrt(1.0 - sinx * sinx)));
										sinx2 = cosx * cosx;
										cosx2 = Math.Sqrt(1.0 - sinx2);
										cosx2sq = cosx2 * cosx2;
										sincos = cosx * cosx2;

										// Rotates entries i and ip of every other row of a, and
										// columns i and ip of r, so r stays the product of all
										// rotations so far.
										for (i1 = 0; i1 < rows; i1++)
										{
											if ((i1 != i) && (i1 != ip))
											{
												h = a[i1, i] * cosx2 - a[i1, ip] * cosx;
												a[i1, ip] = a[i1, i] * cosx + a[i1, ip] * cosx2;
												a[i1, i] = h;
											}

											// compose rotation by repeated rotation.
											h = r[i1, i] * cosx2 - r[i1, ip] * cosx;
											r[i1, ip] = r[i1, i] * cosx + r[i1, ip] * cosx2;
											r[i1, i] = h;
										}

										// The 2×2 block is updated last from saved values, because
										// each of its three new entries depends on the old a[i,i],
										// a[ip,ip] and a[i,ip].
										oldg = a[i, ip];
										h = a[i, i];
										cs = a[ip, ip];
										pstep = 2 * oldg * sincos;
										sinx = h * cosx2sq + cs * sinx2 - pstep;
										pstep += (h * sinx2 + cs * cosx2sq);
										a[i, ip] = (h - cs) * sincos + oldg * (cosx2sq - sinx2);
										a[i, i] = sinx;
										a[ip, ip] = pstep;
									}
						} while (skip);
					} while (g > eps);
				}
			}

			// sort the eigenvalues.
			for (i1 = 0; i1 < rows; i1++)
				for (i = 0; i < i1; i++)
					if (a[i, i] > a[i1, i1])
					{
						// Sorts ascending by exchanging diagonal entries together with the same
						// two columns of r, so each eigenvector stays paired with its eigenvalue.
						a.Swap(i1, i1, i, i);

						for (ip = 0; ip < rows; ip++)
							r.Swap(ip, i1, ip, i);
					}
		}

		/// <summary>
		/// a = b·aᵀ in place.
		/// </summary>
		public static unsafe void gtprd_mult_left(CMatrix a, CMatrix b)
		{
			fixed (double* A = a.Buf, B = b.Buf)
				MatrixFunctions.gtprd_mult_left(A, B, a.Columns);
		}

		/// <summary>
		/// a = aᵀ·b in place.
		/// </summary>
		public static unsafe void gtprd_mult_right(CMatrix a, CMatrix b)
		{
			fixed (double* A = a.Buf, B = b.Buf)
				MatrixFunctions.gtprd_mult_right(A, B, a.Columns);
		}
		/// <summary>
		/// a = a·bᵀ in place.
		/// </summary>
		public static unsafe void gmprd_mult_tright(CMatrix a, CMatrix b)
		{
			fixed (double* A = a.Buf, B = b.Buf)
				MatrixFunctions.gmprd_mult_tright(A, B, a.Columns);
		}
		/// <summary>
		/// a = bᵀ·a in place.
		/// </summary>
		public static unsafe void gmprd_mult_tleft(CMatrix a, CMatrix b)
		{
			fixed (double* A = a.Buf, B = b.Buf)
				MatrixFunctions.gmprd_mult_tleft(A, B, a.Columns);
		}




		/// <summary>
		/// this = this·refmᵀ. Square general pairs are done in place. Otherwise a transposed deep
		/// copy of refm goes through mprd, and this adopts the result's buffer. Other mode
		/// combinations leave this unchanged.
		/// </summary>
		public void RightMultiplyWithTransposeOf(CMatrix refm)
		{
			if (Mode == matrixmode.general && refm.Mode == matrixmode.general &&
				Rows == Columns && refm.Rows == refm.Columns && Rows == refm.Rows)
				gmprd_mult_tright(this, refm);
			else if ((Mode == matrixmode.symmetric || Mode == matrixmode.general) && refm.Mode == matrixmode.general)
			{
				CMatrix m = new CMatrix(), right = refm.CloneDeep();
				right.Transpose();
				mprd(this, right, m);
				m.CopyToShallow(this);
			}
			else if (Mode == matrixmode.symmetric && refm.Mode == matrixmode.symmetric)
			{
				CMatrix m = new CMatrix(), right = refm.CloneDeep();
				// Transpose returns early for a square symmetric matrix, so the copy is converted
				// to general mode first.
				right.SymmetricToGeneral(); right.Transpose();
				mprd(this, right, m);
				m.CopyToShallow(this);
			}
		}

		/// <summary>
		/// this = refmᵀ·this. The fallback reads from a deep copy because gtprd recreates and
		/// writes this while computing.
		/// </summary>
		public void LeftMultiplyWithTransposeOf(CMatrix refm)
		{
			if (Mode == matrixmode.general && refm.Mode == matrixmode.general &&
				Rows == Columns && refm.Rows == refm.Columns && Rows == refm.Rows)
				gmprd_mult_tleft(this, refm);
			else
			{
				CMatrix a = CloneDeep();
				gtprd(refm, a, this);
			}
		}

		/// <summary>
		/// this = thisᵀ·refm. The fallback passes a deep copy as the left operand for the same
		/// reason.
		/// </summary>
		public void RightMultiplyTransposeWith(CMatrix refm)
		{
			if (Mode == matrixmode.general && refm.Mode == matrixmode.general &&
				Rows == Columns && refm.Rows == refm.Columns && Rows == refm.Rows)
				gtprd_mult_right(this, refm);
			else
				gtprd(CloneDeep(), refm, this);
		}

		// this = thisT * ref
		public void LeftMultiplyTransposeWith(CMatrix refm)
		{
			// Same paths and result as RightMultiplyTransposeWith.
			if (Mode == matrixmode.general && refm.Mode == matrixmode.general &&
				Rows == Columns && refm.Rows == refm.Columns && Rows == refm.Rows)
				gtprd_mult_right(this, refm);
			else
				gtprd(CloneDeep(), refm, this);
		}
		// C = At * A  (A = n x p ==> C = p x p)
		public static void mata(CMatrix a, CMatrix r)
		{
			r.Create(a.Columns, a.Columns, matrixmode.symmetric);
			// Only k ≤ j is computed, one entry per stored element of the symmetric result, with
			// r[j,k] = Σ_l a[l,k]·a[l,j].
			for (int j = 0; j < a.Columns; j++)
				for (int k = 0; k <= j; k++)
				{
					r[j, k] = 0.0;

					for (int l = 0; l < a.Rows; l++)
						r[j, k] += a[l, k] * a[l, j];
				}
		}
		public static unsafe bool minv(CMatrix m, out double det, double eps)
		{
			// A square general m is inverted in place through minvp, which supplies the success
			// flag and determinant. Any other mode or shape returns false with det = NaN and m
			// untouched.
			if (m.Mode == matrixmode.general && m.Rows == m.Columns)
			{
				bool success;
				fixed (double* buf = m.Buf)
					success = MatrixFunctions.minvp(buf, m.Rows, out det, eps);
				return success;
			}
			det = double.NaN;

			return false;
		}

		public static bool shminv(CMatrix binv, double c)
		{
			double k1, k2;
			int nactbnd = binv.Rows;

			// A negligible c returns false and leaves binv unchanged.
			if (Math.Abs(c) <= 1e-15) return false;

			double[] row = new double[nactbnd];
			double[] column = new double[nactbnd];

			for (int i = 0; i < nactbnd; i++)
			{
				binv.GetRow(i, column);
				binv.GetColumn(i, row);
				// k2 = c / (1 + c·b_ii), then binv[j,k] -= k2·binv[j,i]·binv[i,k], skipping zero
				// factors. Example: binv = [0.5] and c = 1 give k2 = 2/3 and 0.5 - (2/3)·0.25 =
				// 1/3 = 1/(2+1).
				k2 = (c) / (1d + c * column[i]);

				for (int j = 0; j < nactbnd; j++)
				{
					if (row[j] != 0)
					{
						k1 = k2 * row[j];

						for (int k = 0; k < nactbnd; k++)
						{
							if (column[k] != 0)
							{
								binv[j, k] -= k1 * column[k];
							}
						}
					}
				}
			}

			return true;
		}
		/// <summary>
		/// Σ a[i,j]·b[j,i] equals trace(a·b) without forming the product; both are taken as square
		/// with a.Rows rows.
		/// </summary>
		public static double TraceOfProduct(CMatrix a, CMatrix b)
		{
			double sum = 0.0;

			for (int n = a.Rows, i = 0; i < n; i++)
				for (int j = 0; j < n; j++)
					sum += a[i, j] * b[j, i];

			return sum;
		}
		public void PremultiplyWithTranspose(CMatrix matrix)
		{
			mata(matrix, this);
		}
		public void PremultiplyWithTranspose(CMatrix first, CMatrix second)
		{
			gtprd(first, second, this);
		}
		public void Multiply(CMatrix first, CMatrix second)
		{
			// this = first·second. A non-general operand takes the indexer path into a general
			// first.Rows × second.Columns result.
			if (first.Mode == matrixmode.general && second.Mode == matrixmode.general)
				gmprd(first, second, this);
			else
			{
				Create(first.Rows, second.Columns, matrixmode.general);

				for (int i = 0; i < m_rows; i++)
					for (int j = 0; j < m_columns; j++)
					{
						this[i, j] = 0.0;

						for (int k = 0; k < first.Columns; k++)
							this[i, j] += first[i, k] * second[k, j];
					}
			}
		}

		// RightMultiply: right-multiply this matrix with <refm>
		public void RightMultiplyWith(CMatrix refm)
		{
			if (Mode == matrixmode.general && refm.Mode == matrixmode.general &&
				Rows == Columns && refm.Rows == refm.Columns && Rows == refm.Rows)
			{
				gmprd_mult_right(this, refm);
				return;
			}

			// The product goes to a fresh matrix because mprd recreates and writes its target
			// while still reading this; CopyTo(this, true) then moves it into this.
			CMatrix m = new CMatrix();
			mprd(this, refm, m);
			m.CopyTo(this, true);
		}

		// RightMultiply: right-multiply this matrix with <refm>
		public void RightMultiplyWithAsync(CMatrix refm)
		{
			// Splits the rows into four ranges of ceil(Rows/4): 10 rows give 0-2, 3-5, 6-8 and 9,
			// each computed in place by its own MatrixMultiplier. refm must be square with
			// this.Columns rows.
			int numcores = 4;

			// create some workers
			BackgroundWorker[] workers = new BackgroundWorker[numcores];
			int partlengths = (this.Rows + numcores - 1) / numcores;

			for (int i = 0; i < numcores; i++)
				workers[i] = new MatrixMultiplier(this, refm, i * partlengths, partlengths);

			BackgroundHandler.RunOnce(workers);
		}

		// LeftMultiply: left-multiply this matrix with <refm> : refm * this
		public void LeftMultiplyWith(CMatrix refm)
		{
			if (Mode == matrixmode.general && refm.Mode == matrixmode.general &&
				Rows == Columns && refm.Rows == refm.Columns && Rows == refm.Rows)
			{
				gmprd_mult_left(this, refm);
				return;
			}

			// Same pattern as RightMultiplyWith with the operands swapped.
			CMatrix m = new CMatrix();
			mprd(refm, this, m);
			m.CopyTo(this, true);
		}

		// invert this matrix
		public bool Invert()
		{
			return Invert(1e-15);
		}

		// invert this matrix
		public bool Invert(double eps)
		{
			double det;

			// Symmetric matrices go through sinv, which succeeds when it returns 0; general ones
			// go through minv; other modes return false unchanged.
			if (m_mode == matrixmode.symmetric)
				return (MatrixFunctions.sinv(this, eps, out det, false) == 0);

			if (m_mode == matrixmode.general)
				return minv(this, out det, eps);

			return false;
		}

		// invert this matrix
		public bool Invert(double eps, out double det)
		{
			// As Invert(eps), but sinv also computes the determinant, and other modes report det =
			// NaN.
			if (m_mode == matrixmode.symmetric)
				return (MatrixFunctions.sinv(this, eps, out det, true) == 0);

			if (m_mode == matrixmode.general)
				return minv(this, out det, eps);

			det = double.NaN;

			return false;
		}

		public void Transpose()
		{
			// Square general matrices swap across the diagonal in place, square matrices of other
			// modes stay as they are, and non-square ones are rebuilt as general with swapped
			// dimensions.
			if (m_rows == m_columns)
			{
				if (m_mode == matrixmode.general)
				{
					double d;

					for (int i = 0; i < m_rows; i++)
						for (int j = 0; j < i; j++)
						{
							d = this[j, i];
							this[j, i] = this[i, j];
							this[i, j] = d;
						}
				}
				else
					// symmetric, diagonal etc. matrix: no need for exchange
					return;
			}
			else
			{
				// Create keeps the buffer, as rows * columns stays the same, so a deep clone keeps the
				// source elements readable during the copy.
				CMatrix refm = CloneDeep();
				Create(m_columns, m_rows, matrixmode.general);

				for (int i = 0; i < m_rows; i++)
					for (int j = 0; j < m_columns; j++)
						this[i, j] = refm[j, i];
			}
		}

		public void Eigen(CMatrix eigenvalues)
		{
			// The eigenvalues end on this matrix's diagonal in ascending order; the argument
			// receives the rotation matrix built by eigen.
			eigen(this, eigenvalues);
		}

		public int Values()
		{
			int count = 0;

			for (int i = 0; i < Rows; i++)
				for (int j = 0; j < Columns; j++)
					if (this[i, j] != 0.0)
						count++;

			return count;
		}

		public int Sparseness()
		{
			// Percentage of non-zero entries, truncated by integer division: 3 of 8 gives 37. A
			// matrix with no entries divides by zero.
			return Values() * 100 / (Rows * Columns);
		}

		/// <summary>
		/// Counts distinct non-zero values; the per-value counts in dist are kept, but only the
		/// number of keys is returned.
		/// </summary>
		public int DistinctValues()
		{
			double d;
			int i;

			Dictionary<double, int> dist = new Dictionary<double, int>();

			for (int row = 0; row < Rows; row++)
				for (int column = 0; column < Columns; column++)
				{
					d = this[row, column];

					if (d != 0)
					{
						if (dist.TryGetValue(d, out i))
							dist[d] = i + 1;
						else
							dist.Add(d, 1);
					}
				}

			return dist.Count;
		}

		// CloneShallow: returns a shallow clone of the matrix
		// (=same data reference as this matrix) so when this contents is altered the clone contents
		// also will be altered. However, the object itself is different. Therefore you can
		// assign a new object to the matrix without changing the original

		public CMatrix CloneShallow()
		{
			CMatrix matrix = new CMatrix();
			this.CopyToShallow(matrix);
			return matrix;
		}

		public CMatrix CloneDeep()
		{
			CMatrix matrix = new CMatrix();
			this.CopyToDeep(matrix);
			return matrix;
		}

		public void CopyToDeep(CMatrix target)
		{
			// target is recreated with this shape and mode, then receives all of m_data, so its
			// new buffer must hold at least m_data.Length elements.
			target.Create(m_rows, m_columns, m_mode);
			Array.Copy(m_data, target.m_data, m_data.Length);
		}

		public void CopyToShallow(CMatrix target)
		{
			// target shares this buffer, so writes to elements through either matrix are seen by
			// both.
			target.m_rows = m_rows;
			target.m_columns = m_columns;
			target.m_mode = m_mode;
			target.m_data = m_data;
		}

		public double Cov(int col1, int col2)
		{
			unsafe
			{
				fixed (double* data = m_data)
				{
					// Population covariance of two columns, each a contiguous run of Rows
					// elements. Example: columns [1,3] and [2,6] have means 2 and 4, giving
					// ((-1)(-2) + 1·2)/2 = 2.
					double* column1 = data + col1 * Rows, column2 = data + col2 * Rows;
					return CoVariance(column1, column2, Rows);
				}
			}
		}

		unsafe double CoVariance(double* d, double* e, int nCount)
		{
			double d1 = 0.0;
			int nbrEntries = nCount;

			double dMeanD = Mean(d, nCount);
			double dMeanE = Mean(e, nCount);

			while (nCount-- > 0)
				d1 += (*d++ - dMeanD) * (*e++ - dMeanE);

			// Divides by the count, not count - 1; a zero count gives 0/0 = NaN.
			return d1 / nbrEntries;
		}

		unsafe double Mean(double* d, int nCount)
		{
			if (nCount == 0) return 0.0;

			return Sum(d, 0, nCount - 1) / nCount;
		}

		static unsafe double Sum(double* v1, int first, int last)
		{
			// Sums v1[first..last] inclusive; last < first gives 0.
			int count = last - first + 1;
			double sum0 = 0.0;

			v1 += first;

			while (count-- > 0)
				sum0 += *v1++;

			return sum0;
		}

		public string ToString(string format)
		{
			// Writes Length, Rows and Columns lines, then one line per row with each entry
			// formatted and followed by a tab; format "F2" becomes the pattern {0:F2}.
			StringBuilder sb = new StringBuilder();
			sb.AppendFormat("Length {0}\r\n", Length);
			sb.AppendFormat("Rows {0}\r\n", Rows);
			sb.AppendFormat("Columns {0}\r\n", Columns);
			string s0 = string.Format("{0}{1}{2}", "{0:", format, "}");
			string s, item = s0 + "\t";
			List<string> l = new List<string>();

			for (int i = 0; i < Rows; i++)
			{
				s = string.Empty;

				for (int j = 0; j < Columns; j++)
					s += string.Format(item, this[i, j]);

				l.Add(s);
			}

			return sb.ToString() + string.Join("\r\n", l.ToArray());
		}
	}

	public static partial class MatrixFunctions
	{
		public static unsafe void memcpy(double* target, double* source, int nCount)
		{
			// Copies nCount doubles from source to target as 2·nCount 32-bit ints: t reads source
			// and s writes target.
			int* t = (int*)source, s = (int*)target;
			nCount *= 2;
			while (nCount-- > 0)
				*s++ = *t++;
		}

		public static unsafe void gmprd(double* first, double* second, double* target, int rows1, int columns1, int columns2)
		{
			// Column-major target = first·second. For each column of second and each row j of
			// first, the dot product steps along row j with stride rows1 and down the column
			// contiguously, filling target in storage order.
			double* f0, s0;

			while (columns2 > 0)
			{
				f0 = first;
				s0 = second;

				for (int j = 0; j < rows1; j++)
				{
					double* f = f0 + j, s = s0;
					*target = 0.0;

					for (int k = columns1; k > 0; k--)
					{
						(*target) += (*f) * (*s++);
						f += rows1;
					}

					target++;
				}

				second += columns1;
				columns2--;
			}
		}

		public static unsafe void gmprd_mult_right(double* first, double* second, int rows)
		{
			// first = first·second for square matrices, one row at a time. Row k of the product
			// depends only on row k of first, so it is built in D and written back before the next
			// row is read.
			fixed (double* D = new double[rows])
			{
				double* diff, tempdiff, secdiff;

				for (int k = 0; k < rows; k++)
				{
					tempdiff = D;
					secdiff = second;
					for (int j = 0; j < rows; j++)
					{
						diff = first + k;
						*tempdiff = 0.0;
						for (int i = 0; i < rows; i++)
						{
							*tempdiff = *tempdiff + (*diff) * (*secdiff++);
							diff += rows;
						}
						tempdiff++;
					}
					tempdiff = D;
					diff = first + k;
					for (int j = 0; j < rows; j++)
					{
						*diff = *tempdiff++;
						diff += rows;
					}
				}
			}
		}



		public static unsafe void gmprd_mult_left(double* first, double* second, int rows)
		{
			// first = second·first, column by column. Column k of the product needs only column k
			// of first, so D collects it and memcpy overwrites that contiguous column.
			fixed (double* D = new double[rows])
			{
				double* diff, temp;
				double* FIRST = first;
				double* SECOND, SECONDDIFF;
				for (int k = 0; k < rows; k++)
				{
					temp = D;
					SECOND = second;

					for (int j = 0; j < rows; j++)
					{
						diff = FIRST;
						SECONDDIFF = SECOND;
						*temp = 0.0;
						for (int i = 0; i < rows; i++)
						{
							*temp = *temp + (*diff++) * (*SECONDDIFF);
							SECONDDIFF += rows;
						}
						temp++; SECOND++;
					}
					memcpy(FIRST, D, rows);
					FIRST += rows;
				}
			}

		}

		// it multiplies the matrices while the first matrix is first transposed
		public static unsafe void gtprd(double* first, double* second, double* target, int rows1, int columns1, int columns2)
		{
			int i, j;
			double* f, s;

			double* s0 = second;

			// first's columns are contiguous, so f runs on from one column to the next. Each
			// target entry (i,c) is column i of first dotted with column c of second, giving a
			// columns1 × columns2 result.
			while (columns2 > 0)
			{
				f = first;
				i = columns1;

				while (i > 0)
				{
					s = s0;
					*target = 0.0;

					for (j = rows1; j > 0; j--)
						*target = (*target) + (*f++) * (*s++);

					i--; target++;
				}

				columns2--; s0 += rows1;
			}
		}

		public static unsafe int sinv(CMatrix a, double eps, out double det, bool flag)
		{
			// Inverts the packed symmetric positive definite a in place. mfsd factors it as UᵀU;
			// the first pass then inverts the triangular factor, and the second multiplies it by
			// its transpose, leaving A⁻¹ in the same packed storage.
			int n = a.Rows;
			double dii, value;
			int ji, ip, k;
			int icol, imin, jlast;

			// A positive icol only signals lost significance; the inversion still runs and 0 is
			// returned.
			CMatrix.mfsd(a, eps, out icol);
			det = double.NaN;

			// Refuse a non-positive definite matrix, but also return the integer
			// that is stored at icol.
			if (icol < 0) return icol;

			fixed (double* pa = a.Buf)
			{
				double* a00, a0, a1, aip, ak, aji;
				int i, j;

				// a00 and a0 start at the last packed element, the (n-1, n-1) diagonal, and the
				// first pass works backwards from there.
				a00 = a0 = ((pa + a.Length) - 1);

				if (flag)
				{
					// det(A) = (Π u_ii)² since A = UᵀU: for [[4,2],[2,3]], the diagonal 2 and √2
					// gives (2√2)² = 8. det stays NaN when flag is false.
					det = 1.0;

					for (i = 0; i < n; i++)
						det *= a[i, i];

					det *= det;
				}

				i = 0;

				while (i < n)
				{
					dii = 1.0 / (*a0); (*a0) = dii;

					imin = n;
					jlast = n - i;

					if (i > 0)
					{
						a1 = a00;
						ip = 0;

						while (ip < i)
						{
							value = 0.0;
							imin--; aip = a0;
							ak = a1 + 1; ji = jlast;

							while (ji <= imin)
							{
								aip += ji;
								value += (*ak) * (*aip);
								ji++; ak++;
							}

							(*(a1)) = -value * dii;
							a1 -= imin;

							ip++;
						}
					}

					i++;

					a0 -= imin;
					a00--;
				}

				i = 0;

				while (i < n)
				{
					a0 += i + 1;
					aji = a0; ip = i;

					while (ip < n)
					{
						value = 0.0;
						k = ip;
						ak = aji;

						while (k < n)
						{
							value = value + (*(ak + ip - i)) * (*ak);
							ak += k = k + 1;
						}

						(*aji) = value;
						aji += ip = ip + 1;
					}

					i++;
				}
			}
			return 0;
		}

		public static unsafe void SwapVec(double* a, double* b, int length)
		{
			while (length-- > 0)
				swap(a++, b++);
		}

		public static unsafe void swap(double* value1, double* value2)
		{
			double tmp = (*value1);
			(*value1) = (*value2);
			(*value2) = tmp;
		}

		public static void swap(ref double value1, ref double value2)
		{
			double tmp = value1;
			value1 = value2;
			value2 = tmp;
		}

		public static unsafe void transpose(double* buf, int rows)
		{
			// In-place transpose of a square column-major buffer: each pair across the diagonal is
			// swapped once, and the diagonal stays put.
			for (int ii = 0; ii < rows; ii++)
				for (int jj = 0; jj < ii; jj++)
					if (ii != jj)
						swap(buf + ii + rows * jj, buf + jj + rows * ii);
		}

		public static unsafe void gmprd_mult_tleft(double* aa, double* bb, int rows)
		{
			// aa = bbᵀ·aa in place. The new column i holds its old column i dotted with each
			// contiguous column of bb, so t buffers the column before memcpy writes it back.
			fixed (double* t = new double[rows])
			{
				double* cc, temp;
				double* a = aa;
				double* b;

				for (int i = 0; i < rows; i++)
				{
					temp = t;
					b = bb;

					for (int j = 0; j < rows; j++)
					{
						cc = a;
						*(temp) = 0.0;

						for (int k = 0; k < rows; k++)
							*(temp) = *(temp) + (*cc++) * (*b++);

						temp++;
					}

					memcpy(a, t, rows);
					a += rows;
				}

			}
		}



		public static unsafe void gtprd_mult_right(double* a, double* b, int rows)
		{
			// (bᵀa)ᵀ = aᵀb, so a becomes aᵀ·b.
			gmprd_mult_tleft(a, b, rows);
			transpose(a, rows);
		}

		public static unsafe void gmprd_mult_tright(double* a, double* b, int rows)
		{
			// a = a·bᵀ in place, row by row: entry (k,j) pairs row k of a with row j of b, both
			// read with stride rows.
			fixed (double* t = new double[rows])
			{
				double* diff, tempdiff;
				double* FIRST = a, SECONDDIFF;
				double* SECOND, FIRSTDIFF;
				for (int k = 0; k < rows; k++)
				{
					tempdiff = t;
					SECOND = b;

					for (int j = 0; j < rows; j++)
					{
						diff = FIRST;
						FIRSTDIFF = SECOND;
						SECONDDIFF = FIRSTDIFF;
						*tempdiff = 0;
						for (int i = 0; i < rows; i++)
						{
							*tempdiff = *tempdiff + (*diff) * (*SECONDDIFF);
							diff += rows;
							SECONDDIFF += rows;

						}
						SECOND++;
						tempdiff++;
					}
					tempdiff = t;
					diff = FIRST;

					for (int j = 0; j < rows; j++)
					{
						*diff = *tempdiff++;
						diff += rows;
					}
					FIRST++;
				}
			}
		}

		public static unsafe void gtprd_mult_left(double* a, double* b, int rows)
		{
			// (a·bᵀ)ᵀ = b·aᵀ, so a becomes b·aᵀ.
			gmprd_mult_tright(a, b, rows);
			transpose(a, rows);
		}

		public static unsafe double ScalarProduct(double* a, double* b, int length)
		{
			return ScalarProduct0(a, b, length);
		}

		public static unsafe double ScalarProduct(double start, double* a, double* b, int length)
		{
			// Adds the dot product onto start; ScalarProduct1 is the same with start fixed at 1.
			while (length-- > 0)
				start += *a++ * *b++;

			return start;
		}

		public static unsafe double ScalarProduct0(double* a, double* b, int length)
		{
			double ret = 0.0;

			while (length-- > 0)
				ret += *a++ * *b++;

			return ret;
		}
		public static unsafe double ScalarProduct1(double* a, double* b, int length)
		{
			double ret = 1;

			while (length-- > 0)
				ret += *a++ * *b++;

			return ret;
		}

		public static unsafe double SumSquaredDifferences(double* a, double* b, int length)
		{
			double ret = 0.0, temp;

			while (length-- > 0)
			{
				temp = *a++ - *b++;
				ret += temp * temp;
			}

			return ret;
		}

		public static unsafe int SumSquaredDifferences(int* a, int* b, int length)
		{
			// Accumulates in int, so large differences or long inputs can exceed its range; the 64
			// and Dbl variants accumulate in long and double instead.
			int ret = 0, temp;

			while (length-- > 0)
			{
				temp = *a++ - *b++;
				ret += temp * temp;
			}

			return ret;
		}

		public static unsafe long SumSquaredDifferences64(int* a, int* b, int length)
		{
			long ret = 0, temp;

			while (length-- > 0)
			{
				temp = *a++ - *b++;
				ret += temp * temp;
			}

			return ret;
		}

		public static unsafe double SumSquaredDifferencesDbl(int* a, int* b, int length)
		{
			double ret = 0.0, temp;

			while (length-- > 0)
			{
				temp = *a++ - *b++;
				ret += temp * temp;
			}

			return ret;
		}
	}
}
