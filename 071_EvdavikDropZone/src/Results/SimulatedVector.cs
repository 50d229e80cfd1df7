/*
 * Compresses a double vector into one byte bucket index per element relative to its min and max,
 * and keeps a VectorScale that converts indices back to values. When the range is degenerate, with
 * all values equal or no data, every index is the constant 0 and no byte array is allocated.
 */
using System;

namespace Evdavik.DropZone.Results
{
	[Serializable]
	public class SimulatedVector : ISimulatedData
	{
		private IArray ClusterIndex { get; }
		public VectorScale Scale { get; }

		public const int Steps = 50;
		private const double StepScale = 0.020002; // Differenzwerte weden um stepsize erhöht, damit auch die absoluten Maxima erreicht werden.
		public SimulatedVector(double[] data)
		{
			double min = double.MaxValue, max = double.MinValue;
			for (int i = 0; i < data.Length; i++)
			{
				double d = data[i];
				if (d < min) min = d;
				if (d > max) max = d;
			}
			Scale = new VectorScale(min, max, Steps);
			ClusterIndex = CreateIndex(data, min, max);
		}
		public SimulatedVector(double[] data, double min, double max)
		{
			Scale = new VectorScale(min, max, Steps);
			ClusterIndex = CreateIndex(data, min, max);
		}
		/// <summary>
		/// erzeuge Konvertierungshilfsarray
		/// </summary>
		private static IArray CreateIndex(double[] data, double min, double max)
		{
			// min still double.MaxValue or max still double.MinValue means the scan saw no values.
			if (min == max || min == double.MaxValue || max == double.MinValue)
				return new InternalConst(0, data.Length);
			else
			{
				// The divisor is about range/49.995, so indices stay within 0..49: with min 0 and
				// max 10, value 10 maps to floor(49.995) = 49 and 5 to 24.
				double scalefactor = (max - min) * StepScale;
				byte[] idx = new byte[data.Length];
				for (int i = 0; i < data.Length; i++)
				{
					idx[i] = (byte)Math.Floor((data[i] - min) / scalefactor);
				}
				return new InternalArray(idx);
			}
		}

		public byte this[int index] { get { return ClusterIndex[index]; } }
		public int Length { get { return ClusterIndex.Length; } }

		#region Hilfsstrukturen
		private interface IArray
		{
			byte this[int index] { get; }
			int Length { get; }
		}

		[Serializable]
		private class InternalArray : IArray
		{
			private byte[] m_array;

			public InternalArray(byte[] array)
			{
				m_array = array;
			}

			public byte this[int index]
			{
				get { return m_array[index]; }
			}
			public int Length { get { return m_array.Length; } }
		}

		[Serializable]
		private class InternalConst : IArray
		{
			readonly byte m_constant;
			readonly int m_length;
			public InternalConst(byte constant, int length)
			{
				m_constant = constant; m_length = length;
			}
			public byte this[int index]
			{
				get { return m_constant; }
			}
			public int Length
			{
				get { return m_length; }
			}
		}
		#endregion
	} //endclass SimulatedVector
}
