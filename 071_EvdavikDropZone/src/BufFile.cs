/*
 * Stores simulation rows in a temporary file that is deleted on close. Rows are written one after
 * another through AddRow until exactly Loops rows exist. CloseWriting then flushes and opens a
 * reader on the same stream, and only after that can column vectors be read back. The file is
 * row-major with 8-byte doubles, so reading one variable across all loops seeks over the other
 * columns between reads. ExpensiveReading returns true, unlike the in-memory tables.
 */
using System;
using System.IO;

namespace Evdavik.DropZone
{
	internal class BufFile : ILoopBuf, IDisposable
	{
		protected int m_count;
		protected readonly string m_filename;
		protected readonly FileStream m_stream;
		protected BinaryWriter m_writer;
		protected BinaryReader m_reader;
		protected readonly int m_loops;
		protected readonly IBufRowDefinition m_def;
		protected bool m_closed;

		public BufFile(int loops, IBufRowDefinition def)
		{
			m_filename = Path.GetTempFileName();

			m_loops = loops;
			m_def = def;
			m_count = 0;
			m_closed = false;
			
			// DeleteOnClose removes the temporary file once the stream is closed in Dispose.
			m_stream = File.Create(m_filename,
				4 * 1024,
				FileOptions.DeleteOnClose | FileOptions.SequentialScan);
			m_writer = new BinaryWriter(m_stream);
		}

		BufRow ILoopBuf.CreateRow()
		{
			// Rows are always double rows, which matches the 8-byte stride the read methods
			// assume.
			return new BufDoubleRow(m_def.VariableCount);
		}

		void ILoopBuf.AddRow(BufRow row)
		{
			if (m_closed)
				throw new InvalidOperationException("Simulation finished, cannot execute BufFile.Next");
			// At most m_loops rows may be written, and CloseWriting requires the count to match
			// exactly.
			if (m_count >= m_loops)
				throw new InvalidOperationException("Buffer overflow, unexpected write after end");
			row.Write(m_writer);
			m_count++;
		}

		public void CloseWriting()
		{
			if (m_count != m_loops)
				throw new InvalidOperationException("Simulation not finished");
			m_stream.Flush();

			m_closed = true;

			// The reader shares the stream with the writer, so its position is set by the Seek
			// calls in the read methods.
			m_reader = new BinaryReader(m_writer.BaseStream);
		}

		public void Dispose()
		{
			m_stream.Close();

			if (m_reader != null)
			{
				m_reader.Dispose();
				m_reader = null;
			}

			if (m_writer != null)
			{
				m_writer.Close();
				m_writer = null;
			}
		}

		public bool ExpensiveReading => true;

		public int Loops => m_loops;

		/// <summary>
		/// since we are already using a file to read vectors, presorting is of no use and may simply be skipped
		/// </summary>
		public void GetVectorPreSorted(int qindex, BufVector vector)
		{
			GetVector(qindex, vector);
		}

		public void GetVector(int qindex, BufVector vector)
		{
			if (!m_closed)
				throw new InvalidOperationException("Accessing Vector before Simulation is finished");

			// Example with 5 variables: qindex 2 starts at byte 16, and after each 8-byte read a
			// skip of 32 bytes lands on column 2 of the next row (byte 56).
			m_stream.Seek(qindex * 8, SeekOrigin.Begin);

			long skip = (m_def.VariableCount - 1) * 8;

			for (int i = 0; i < m_loops - 1; i++)
			{
				vector.data[i] = m_reader.ReadDouble();
				m_stream.Seek(skip, SeekOrigin.Current);
			}

			// The last value is read outside the loop so that no seek past the final row follows
			// it.
			vector.data[m_loops - 1] = m_reader.ReadDouble();

			vector.IsSorted = false;
		}

		public void GetVectors(int[] IndexInBuf, BufVector[] vector)
		{
			throw new NotSupportedException("läuft zwar, aber File wird zu oft gelesen");
		}

		public void GetVectors(int StartInBuf, int count, BufVector[] vector)
		{
			if (!m_closed)
				throw new InvalidOperationException("Accessing Vector before Simulation is finished");

			m_stream.Seek(StartInBuf * 8, SeekOrigin.Begin);

			// Reads count adjacent columns from each row. With 5 variables, StartInBuf 1 and count
			// 2, each row reads bytes 8 to 24, and a skip of 24 reaches column 1 of the next row
			// at byte 48.
			long skip = (m_def.VariableCount - count) * 8;

			for (int index = 0; index < m_loops - 1; index++)
			{
				for (int index_q = 0; index_q < count; index_q++)
				{
					vector[index_q].data[index] = m_reader.ReadDouble();
				}

				m_stream.Seek(skip, SeekOrigin.Current);
			}

			for (int index_q = 0; index_q < count; index_q++)
			{
				vector[index_q].data[m_loops - 1] = m_reader.ReadDouble();
				vector[index_q].IsSorted = false;
			}
		}

		public void GetRow(int loop, ref BufRow row)
		{
			// The cast to long before multiplying keeps the byte offset from overflowing int when
			// the loop count is large.
			m_stream.Seek((long)m_def.VariableCount * loop * 8, SeekOrigin.Begin);

			for (int index = 0; index < m_def.VariableCount; index++)
				row[index] = m_reader.ReadDouble();
		}
	}
}
