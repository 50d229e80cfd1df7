/*
 * Destiny variant that reads its values from a binary file instead of drawing them. After the base
 * Start, the file is opened and its header checked. The header is a length-prefixed string that
 * must equal SerializeInfo ignoring case, plus one further byte, followed by 8-byte doubles
 * ordered by loop, then period, then dispenser index. Load seeks to a single value while holding a
 * lock on the stream. RNCSettings holds an option and a file name and is registered under a
 * default settings key.
 */
using System;
using System.CodeDom.Compiler;
using System.IO;
using Evdavik.Basics;
// using Evdavik.Basics.Adapter;  (nothing used from it)
// using Evdavik.Destiny.Adapter;  (nothing used from it)
using Evdavik.Sim;
using File = System.IO.File;

namespace Evdavik.Destiny
{
    public class DestinyLoading : Destiny, IDisposable
    {
        private Stream m_stream;
        private BinaryReader m_reader;
        private long m_dataOffset;
        private readonly string m_filename;


        public DestinyLoading(string filename, DestinyComposer composer) : base(composer)
        {
            m_filename = filename;
            m_dataOffset = 0;
        }


        public override void Start(int MaxLoops, int MaxPeriods)
        {
            base.Start(MaxLoops, MaxPeriods);

            // Eight bytes per value, for every dispenser, period and loop.
            var totalsize = 8 * TotalValues;

            m_stream = new FileStream(m_filename, FileMode.Open, FileAccess.Read);
            var serialize = Destiny.SerializeInfo;
            m_reader = new BinaryReader(m_stream);
            
            var rserial = m_reader.ReadString();

            m_reader.ReadByte();
            m_dataOffset = m_stream.Position;
            // The length is checked before the header comparison, so a short file reports its
            // expected size first.
            if (m_stream.Length < totalsize+m_dataOffset)
                throw new InvalidOperationException(string.Format("File zu kurz, {0:#,##0} Bytes erwartet", totalsize + m_dataOffset));
            
            if (!string.Equals(serialize, rserial, StringComparison.OrdinalIgnoreCase))
                throw new InvalidOperationException(string.Format("random number definition mismatch", totalsize + m_dataOffset));
            m_reader = new BinaryReader(m_stream);
        }



        public override void Stop()
        {
            m_stream.Close();
        }


        /// <summary>
        /// Example: with MaxPeriods 10 and RowLength 4, loop 2, period 3, index 1 gives
        /// ((2*10+3)*4+1)*8 = 744 bytes past the data offset.
        /// </summary>
        protected double Load(int loop, int period, int randomindex)
        {
            // The seek and the read must happen together; the lock stops threads that share this
            // stream from moving its position in between.
            lock (m_stream)
            {
                m_stream.Seek(m_dataOffset + (((((long) loop * MaxPeriods + period) * RowLength) + randomindex) * 8), SeekOrigin.Begin);
                return m_reader.ReadDouble();
            }
        }


        public override void StartLoop(RandomParameter param)
        {
        }

        public override void StartPeriod(RandomParameter param)
        {
        }

        /// <summary>
        /// The null checks let Dispose run even before Start has opened the stream.
        /// </summary>
        public void Dispose()
        {
            m_stream?.Dispose();
            m_reader?.Dispose();
        }
    }

    public class RNCSettings
    {
        public RNCOption option;
        public string filename;

        public RNCSettings()
        {
            filename="numbers.cache";
        }

        public static readonly SettingsKey<RNCSettings> DefaultSettingsKey = "RNC";
    }
}
