/*
 * Defines one buffer row of per-variable values that can be written to and read from a binary
 * stream. BufDoubleRow stores 8-byte doubles and BufSingleRow stores 4-byte floats; both expose
 * their values as double through the indexer.
 */
using System.IO;

namespace Evdavik.DropZone
{
	internal abstract class BufRow
	{
		public abstract int Length { get; }

		public abstract void Write(BinaryWriter writer);

		public abstract void Read(BinaryReader reader);

		public abstract double this[int index] { get; set; }
	}

	internal class BufDoubleRow : BufRow
	{
		protected readonly internal double[] m_data;

		public BufDoubleRow(int length)
		{
			m_data = new double[length];
		}

		public override int Length => m_data.Length;

		public override void Write(BinaryWriter writer)
		{
			for (int index = 0; index < m_data.Length; index++)
				writer.Write(m_data[index]);
		}

		public override void Read(BinaryReader reader)
		{
			for (int index = 0; index < m_data.Length; index++)
				m_data[index] = reader.ReadDouble();
		}

		public override double this[int index]
		{
			get => m_data[index];
			set => m_data[index] = value;
		}
	}

	internal class BufSingleRow : BufRow
	{
		protected readonly internal float[] m_data;

		public BufSingleRow(int length)
		{
			m_data = new float[length];
		}

		public override int Length => m_data.Length;

		public override void Write(BinaryWriter writer)
		{
			// Each value takes 4 bytes, so a stream of these rows has half the stride of double
			// rows.
			for (int index = 0; index < m_data.Length; index++)
				writer.Write(m_data[index]);
		}

		public override void Read(BinaryReader reader)
		{
			for (int index = 0; index < m_data.Length; index++)
				m_data[index] = reader.ReadSingle();
		}
		
		public override double this[int index]
		{
			get => m_data[index];
			// Narrowing to float keeps only about 7 significant digits, and the getter widens the
			// stored float back to double.
			set => m_data[index] = (float)value;
		}

	}
}
