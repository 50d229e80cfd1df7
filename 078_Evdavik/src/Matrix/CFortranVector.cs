/*
 * Owns a resizable double buffer with allocation, fill, copying and a mean-of-squares helper for
 * subclasses.
 */
using System;
using System.Collections.Generic;

namespace Evdavik.Matrix
{
	public class CFortranVector {
		protected double[] m_data;

		public CFortranVector() {
		}

		/// <summary>
		/// A buffer of the same length is kept as is, not cleared.
		/// </summary>
		public void Create(int length) {
			if (Length != length) {
				m_data=new double[length];
			}
		}
		public double[] Buf { get { return m_data; } }
		public double this[int n] { get { return m_data[n]; } set { m_data[n]=value; } }
		public int Length { get { if (m_data==null) return 0; else return m_data.Length;} }
		public unsafe void SetScalar(double value) {
			if (m_data==null) return;
			int n=m_data.Length;
			fixed (double* p = m_data) {
				double* t=p;
				while (n-->0) { *t=value; t++;}
			}
		}
		/// <summary>
		/// Sum of squares divided by nCount; for {1,3} it returns (1+9)/2 = 5.
		/// </summary>
		protected unsafe static double _streuung(double* buf, int nCount) {
			double res=0;
			int ln = nCount;
			while (ln>0) {
				res+=(*buf)*(*buf);
				ln--;
				buf++;
			}
			return res/nCount;
		}
		public CFortranVector Clone(bool shallow) {
			CFortranVector nv = new CFortranVector();
			this.CopyTo(nv, shallow);
			return nv;
		}
		public void CopyTo(CFortranVector target, bool shallow) {
			if (shallow) {
				// Shallow copies share one array, so writes through either object show in both.
				target.m_data=this.m_data;
			} else {
				target.Create(this.Length);
				if (this.m_data!=null) Array.Copy(this.m_data, target.m_data, this.m_data.Length);
			}
		}
	}
}
