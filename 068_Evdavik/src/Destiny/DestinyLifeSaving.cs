/*
 * Adds file output to DestinyLife's sampling. Start creates the file and writes a header followed
 * by the PollSetStructure layout, then records where data begins. EndLoop appends one record for
 * each ended loop, and Save overwrites a single 8-byte value at a computed position in the data
 * region. EndLoop and Save share m_syncRoot3, so their writes and seeks do not interleave. Stop
 * closes the stream, so it must come after the last loop.
 */
using System.IO;

namespace Evdavik.Destiny {
	public class DestinyLifeSaving : DestinyLife {
	    private Stream m_stream;
	    private BinaryWriter m_writer;
		/// <summary>
		/// Stream position just past the header and structure; Save measures its offsets from here.
		/// </summary>
		private long m_dataOffset;
		private readonly string m_filename;
	    private PollSetStructure m_structure;
	    private readonly object m_syncRoot3 = new object();

	    public DestinyLifeSaving(string filename, DestinyComposer composer) : base(composer) {
			m_filename = filename;
			m_dataOffset = 0;
            m_structure = new PollSetStructure(composer);
            }

        public override void Start(int MaxLoops, int MaxPeriods) {
            base.Start(MaxLoops, MaxPeriods);
            // Set before the structure is written, because PollSetStructure.Write stores
            // MaxPeriods in the header.
            m_structure.MaxPeriods = MaxPeriods;
            m_stream = new FileStream(m_filename, FileMode.Create, FileAccess.Write);
            m_writer = new BinaryWriter(m_stream);
            m_writer.Write(Destiny.SerializeInfo);
            m_writer.Write((byte) 26);
            m_writer.Write(0L);
            m_writer.Write(0L);
            m_writer.Write(0L);
            m_structure.Write(m_writer);
            this.m_dataOffset = m_stream.Position;
            }

        public override void EndLoop(RandomParameter param)
        {
            lock (m_syncRoot3)
            {
                base.EndLoop(param);
                m_writer.Write((byte) 240);
                m_writer.Write(param.Loop);
                // Negative periods are skipped at the front; all later periods are written.
                for (int i = param.NegPeriods; i < param.PeriodicPolls.Count; i++)
                {
                    var pset = param.PeriodicPolls[i].RandomSample;
                    for (int j = 0; j < pset.Count; j++)
                    {
                        var sampler = pset[new Int<Dispenser>(j)];
                        // A single value is coded in one signed byte: -2 for 0, -3 for 1, -4 for
                        // NaN, -5 and -6 for negative and positive infinity. Any other value
                        // writes -1 followed by the 8-byte double. The NaN test needs IsNaN
                        // because NaN never compares equal.
                        if (sampler.Length == 1)
                        {
                            double d = sampler[0];
                            if (d == 0)
                                m_writer.Write((sbyte) -2);
                            else if (d == 1)
                                m_writer.Write((sbyte) -3);
                            else if (double.IsNaN(d))
                                m_writer.Write((sbyte) -4);
                            else if (d == double.NegativeInfinity)
                                m_writer.Write((sbyte) -5);
                            else if (d == double.PositiveInfinity)
                                m_writer.Write((sbyte) -6);
                            else
                            {
                                m_writer.Write((sbyte) -1);
                                m_writer.Write(d);
                            }
                        }
                        else
                        {
                            // The count fits one byte up to 127; larger counts write -128 and then
                            // the Int32 count. Negative leading bytes therefore mark either a
                            // single-value code or a long count.
                            if (sampler.Length <= 127) m_writer.Write((sbyte) sampler.Length);
                            else
                            {
                                m_writer.Write((sbyte) -128);
                                m_writer.Write(sampler.Length);
                            }
                            for (int k = 0; k < sampler.Length; k++)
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

        public void Save(int loop, int period, int randomindex, double value)
            {
			lock (m_syncRoot3) {
			    long pos = m_stream.Position;
			    // Cells are 8 bytes, ordered by loop, then period, then column. For example, loop
			    // 2, period 3, column 1 with MaxPeriods 10 and RowLength 4 gives ((2*10+3)*4+1)*8
			    // = 744 bytes past m_dataOffset.
			    m_stream.Seek(this.m_dataOffset + ((((long) loop * MaxPeriods + period) * RowLength + randomindex) * 8), SeekOrigin.Begin);
                m_writer.Write(value);
			    // Restoring the position lets later EndLoop records keep appending where they left
			    // off.
			    m_stream.Seek(pos, SeekOrigin.Begin);
			    }

            }
	    }
	}
