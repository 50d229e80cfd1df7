/*
 * Runs a destiny's allocators at the start of each loop and period under locks, and in the saving
 * variant streams every loop's samples to a binary file. Start creates the file and writes a
 * header with the poll structure. EndLoop appends one record per loop, Save overwrites one 8-byte
 * value in place, and Stop closes the file, so Start must come before the other three.
 */
using System;
using System.Text;
using System.IO;

namespace Evdavik.Destiny
{
	public class DestinyLife : Destiny
	{
		public DestinyLife(DestinyComposer composer)
			: base(composer)
		{
		}

		readonly object m_syncRoot2 = new object();

		public override void StartLoop(RandomParameter param)
		{
			// With no per-loop allocators the lock is not taken.
			if (m_perLoopSample.Length > 0)
			{
				lock (m_syncRoot2)
				{
					for (int i = 0; i < m_perLoopSample.Length; i++)
						m_perLoopSample[i](param);
				}
			}
		}

		public override void StartPeriod(RandomParameter param)
		{
			// Uses the base class lock, not m_syncRoot2, and runs the allocators listed for
			// param.Period.
			lock (m_syncRoot)
			{
				foreach (var allocator in m_perPeriodSample[param.Period])
				{
					allocator(param);
				}
			}
		}

		public override string ToString()
		{
			StringBuilder rv = new StringBuilder();

			for (int i = 0; i < m_rn.Length; i++)
				rv.AppendLine("   " + m_rn[i].ToString());
			return rv.ToString();
		}
	}

	public class DestinyLifeSaving : DestinyLife
	{
		Stream m_stream = null;
		BinaryWriter m_writer = null;
		long m_dataOffset = 0;

		readonly string m_filename;
		PollSetStructure m_structure;

		public DestinyLifeSaving(string filename, DestinyComposer composer) : 
			base(composer)
		{
			m_filename = filename;
			m_dataOffset = 0;

			m_structure = new PollSetStructure(composer);
		}

		public override void Start(int MaxLoops, int MaxPeriods)
		{
			base.Start(MaxLoops, MaxPeriods);
			m_structure.MaxPeriods = MaxPeriods;

			m_stream = new FileStream(m_filename, FileMode.Create, FileAccess.Write);
			m_writer = new BinaryWriter(m_stream);
			string rv = Destiny.SerializeInfo;
			// The string goes first with BinaryWriter's length prefix, then a version byte and
			// three 8-byte zero fields.
			m_writer.Write(rv);
			m_writer.Write((byte) 26);	// version number
			m_writer.Write((long) 0);	// maxloops
			m_writer.Write((long) 0);	// maxperiods
			m_writer.Write((long) 0);	// rowlength

			m_structure.Write(m_writer);

			m_dataOffset = m_stream.Position;
		}

		readonly object m_syncRoot3 = new object();

		public override void EndLoop(RandomParameter param)
		{
			lock (m_syncRoot3)
			{
				base.EndLoop(param);

				// Each loop record opens with the marker 0xF0 and the loop number.
				m_writer.Write((byte) 0xF0);
				m_writer.Write(param.Loop);

				// NegPeriods periods are skipped at the front; all later periods are written.
				for (int j = param.NegPeriods; j < param.PeriodicPolls.Count; j++)
				{
					var pi = param.PeriodicPolls[j];
					var row = pi.RandomSample;
					for (int i = 0; i < row.Count; i++)
					{
						var sampler = row[new Int<Dispenser>(i)];
						// A single value becomes one signed code byte: -2 for zero, -3 for one, -4
						// for NaN, -5 and -6 for negative and positive infinity. Any other value
						// is written as -1 and the 8-byte double, so 0.25 takes 9 bytes and 1.0
						// takes 1.
						if (sampler.Length == 1)
						{
							double v = sampler[0];
							if (v == 0)
							{
								m_writer.Write((sbyte) -2);
								continue;
							}
							else if (v == 1)
							{
								m_writer.Write((sbyte) -3);
								continue;
							}
							else if (Double.IsNaN(v))
							{
								m_writer.Write((sbyte) -4);
								continue;
							}
							else if (v == Double.NegativeInfinity)
							{
								m_writer.Write((sbyte) -5);
								continue;
							}
							else if (v == Double.PositiveInfinity)
							{
								m_writer.Write((sbyte) -6);
								continue;
							}
							else {
								m_writer.Write((sbyte) -1);
								m_writer.Write(v);
								continue;
							}
						}
						// Otherwise the length fits in one byte up to 127; larger lengths write
						// -128 and then the full length, followed by every value, so a length of 0
						// writes a lone 0 byte.
						if (sampler.Length <= 127)
							m_writer.Write((sbyte) sampler.Length);
						else {
							m_writer.Write((sbyte) -128);
							m_writer.Write(sampler.Length);
						}
						for (int k = 0; k < sampler.Length; k++)
						{
							m_writer.Write(sampler[k]);
						}
					}
				}
			}
		}
		public override void Stop()
		{
			m_stream.Close();
		}

		/// <summary>
		/// Assumes fixed 8-byte cells in a row-major layout; for example loop 2, period 1,
		/// MaxPeriods 5, RowLength 10, index 3 gives offset + 904.
		/// </summary>
		public void Save(int loop, int period, int randomindex, double value)
		{
			lock(m_syncRoot3)
			{
				// The old position is restored so EndLoop keeps appending at the end; the shared
				// m_syncRoot3 keeps the two from interleaving their seeks.
				long pos = m_stream.Position;
				m_stream.Seek(m_dataOffset + (((long) loop * this.MaxPeriods + period) * this.RowLength + randomindex) * 8, SeekOrigin.Begin);
				m_writer.Write(value);
				m_stream.Seek(pos, SeekOrigin.Begin);
			}
		}
	}
}
