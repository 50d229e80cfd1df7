using System;

namespace Evdavik.Matrix
{
	public static partial class MatrixFunctions
	{
		/// <summary>
		/// Inverts the n x n matrix a in place (Gauss-Jordan with full pivoting) and gives its
		/// determinant. False, with a left partly changed, when a pivot is not larger than eps in
		/// magnitude (singular matrix). Row- or column-major storage gives the same result.
		/// </summary>
		public static unsafe bool minvp(double* a, int n, out double det, double eps)
		{
			int[] l = new int[n], m = new int[n];
			det = 1.0;
			for (int k = 0; k < n; k++)
			{
				// largest element of the remaining submatrix
				l[k] = k; m[k] = k;
				double big = a[k * n + k];
				for (int j = k; j < n; j++)
					for (int i = k; i < n; i++)
						if (Math.Abs(a[i * n + j]) > Math.Abs(big)) { big = a[i * n + j]; l[k] = i; m[k] = j; }
				// exchange rows
				int r = l[k];
				if (r > k)
					for (int j = 0; j < n; j++) { double h = -a[k * n + j]; a[k * n + j] = a[r * n + j]; a[r * n + j] = h; }
				// exchange columns
				int c = m[k];
				if (c > k)
					for (int i = 0; i < n; i++) { double h = -a[i * n + k]; a[i * n + k] = a[i * n + c]; a[i * n + c] = h; }
				if (Math.Abs(big) <= eps) { det = 0.0; return false; }
				for (int i = 0; i < n; i++)
					if (i != k) a[i * n + k] /= -big;
				for (int i = 0; i < n; i++)
				{
					if (i == k) continue;
					double h = a[i * n + k];
					for (int j = 0; j < n; j++)
						if (j != k) a[i * n + j] += h * a[k * n + j];
				}
				for (int j = 0; j < n; j++)
					if (j != k) a[k * n + j] /= big;
				det *= big;
				a[k * n + k] = 1.0 / big;
			}
			// undo the exchanges, last first
			for (int k = n - 2; k >= 0; k--)
			{
				int c = l[k];
				if (c > k)
					for (int j = 0; j < n; j++) { double h = a[j * n + k]; a[j * n + k] = -a[j * n + c]; a[j * n + c] = h; }
				int r = m[k];
				if (r > k)
					for (int i = 0; i < n; i++) { double h = a[k * n + i]; a[k * n + i] = -a[r * n + i]; a[r * n + i] = h; }
			}
			return true;
		}
	}
}
