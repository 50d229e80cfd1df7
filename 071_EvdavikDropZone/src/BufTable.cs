/*
 * Keeps all simulation rows in memory as an array of row objects, one per loop, filled in order by
 * AddRow. The vector readers require the array to be full. They then copy one or more variable
 * columns across all loops into BufVector arrays. The constructor checks available physical memory
 * before any row exists. CloseWriting and Dispose do nothing, and derived tables choose the row
 * type through CreateRow.
 */
using System;

namespace Evdavik.DropZone
{
	internal abstract class BufTable : ILoopBuf, IDisposable
	{
		protected readonly BufRow[] m_rows;

		protected int m_current;
		protected readonly IBufRowDefinition m_def;
		public abstract BufRow CreateRow();

		protected BufTable(int loops, IBufRowDefinition def)
		{
			m_rows = new BufRow[loops];

			m_def = def;

			Microsoft.VisualBasic.Devices.ComputerInfo computerInfo = new Microsoft.VisualBasic.Devices.ComputerInfo();
			// The estimate assumes 8 bytes per value; for example, 100 variables over 1,000,000
			// loops need 800,000,000 bytes. The check fails if that exceeds seven eighths of
			// available physical memory.
			ulong requ = (ulong)def.VariableCount * (ulong)loops * (ulong)8;
			if (computerInfo.AvailablePhysicalMemory / 8 * 7 < requ)
			{
				throw new OutOfMemoryException(string.Format("Simulation Buffer: at least {0:0.##} GBytes required, {1:0.##} GBytes available", requ / Math.Pow(2, 30), computerInfo.AvailablePhysicalMemory / Math.Pow(2, 30)));
			}

			m_current = 0;
		}

		public bool ExpensiveReading => false;

		void ILoopBuf.AddRow(BufRow row)
		{
			// The row reference itself is stored, so later changes to that row object show up in
			// the buffer. A write past Loops throws from the array index.
			m_rows[m_current++] = row;
		}

		public int Loops => m_rows.Length;

		public unsafe void GetVector(int qindex, BufVector vector)
		{
			if (m_current != m_rows.Length)
				throw new InvalidOperationException("Buffer not full enough to retrieve vectors");

			fixed (double* data = vector.data)
			{
				var cursor = data;
				var count = m_rows.Length;
				// Walks the rows in loop order and writes column qindex into consecutive elements,
				// so vector.data must hold at least Loops values.
				for (int index = 0; count > 0; count--)
				{
					*cursor++ = m_rows[index++][qindex];
				}
			}

			vector.IsSorted = false;
		}

		public unsafe void GetVectorPreSorted(int qindex, BufVector vector)
		{
			if (m_current != m_rows.Length) throw new InvalidOperationException("Buffer not full enough to retrieve vectors");

			fixed (double * data = vector.data)
			{
				double * beginVec = data;
				double * endVec = data + vector.data.Length - 1;

				// The pivot is the middle element the vector holds on entry.
				double pivot = data[vector.data.Length >> 1];
				var count = m_rows.Length;

				double v;
				// Three-way partition. With pivot 5 and values 7, 2, 5, 9, the 2 goes to the front
				// and 7 then 9 go in from the back. The equal value is skipped, and the one
				// remaining slot gets 5, giving 2, 5, 9, 7.
				for (int index = 0; count > 0; count--)
				{
					v = m_rows[index++][qindex];
					if (v < pivot)
						*(beginVec++) = v;
					else if (v > pivot)
						*(endVec--) = v;
				}

				while (beginVec <= endVec)
					*beginVec++ = pivot;
			}

			vector.IsSorted = false;
		}

		public void GetVectors(int[] IndexInBuf, BufVector[] vector)
		{
			if (m_current != m_rows.Length)
				throw new InvalidOperationException("Buffer not full enough to retrieve vectors");

			int length = IndexInBuf.Length;

			for (int index = 0; index < m_rows.Length; index++)
			{
				for (int index_q = 0; index_q < length; index_q++)
				{
					vector[index_q].data[index] = m_rows[index][IndexInBuf[index_q]];
				}
			}

			for (int index_q = 0; index_q < length; index_q++)
				vector[index_q].IsSorted = false;
		}

		public void GetVectors(int StartInRow, int count, BufVector[] vector)
		{
			if (m_current != m_rows.Length)
				throw new InvalidOperationException("Buffer not full enough to retrieve vectors");

			for (int index = 0; index < m_rows.Length; index++)
			{
				for (int index_q = 0; index_q < count; index_q++)
				{
					vector[index_q].data[index] = m_rows[index][StartInRow + index_q];
				}
			}

			for (int index_q = 0; index_q < count; index_q++)
				vector[index_q].IsSorted = false;
		}

		public void GetRow(int loop, ref BufRow row)
		{
			// Replaces the caller's reference with the stored row, so no copy is made and writes
			// through it change the buffer.
			row = m_rows[loop];
		}

		public void CloseWriting()
		{
		}

		public void Dispose()
		{
		}
	}
}
