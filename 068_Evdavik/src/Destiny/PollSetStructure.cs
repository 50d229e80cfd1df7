/*
 * Describes how each column of a poll set is stored in a binary file, and writes that layout and
 * each pollset's values. The constructor picks one PollCell subclass per dispenser from its
 * sampler style. Write emits the row length, MaxPeriods and each cell's signature byte, and Read
 * rebuilds the cells from those signatures. WritePollset hands each cell its column's samplers
 * across all periods, so MaxPeriods must be set before it runs.
 */
using System;
using System.IO;
using System.Linq;

namespace Evdavik.Destiny
{
    public class PollSetStructure
    {
        private readonly Int32 rowlength;
        private readonly PollCell[] cells;

        public Int32 MaxPeriods { get; set; }

        public PollSetStructure(IDestinyDefinition definition)
        {
            rowlength = definition.RowLength;
            cells = new PollCell[rowlength];
            foreach (var dis in definition.GetDispenser())
            {
                var cpt = dis.Buffer.StyleOfSampler;
                // SimpleDouble becomes SimpleDouble|Loopwise when there is at least one drawing
                // and every drawing is PerLoop, which also replaces a Constant flag. Without
                // drawings the style stays, since Any is false on an empty set.
                if (cpt.HasFlag(SamplerStyle.SimpleDouble))
                    if (dis.Drawings.Any() && dis.Drawings.All(x => x.type == Destiny.DrawingType.PerLoop))
                        cpt = SamplerStyle.SimpleDouble | SamplerStyle.Loopwise;
                // Only exact flag combinations match; any other style, including one with extra
                // flags, gets PollCellOther.
                switch (cpt)
                {
                    case SamplerStyle.SimpleDouble | SamplerStyle.Constant:
                        cells[dis.Index.Index] = new PollCellConstant();
                        break;
                    case SamplerStyle.SimpleDouble | SamplerStyle.Loopwise:
                        cells[dis.Index.Index] = new PollCellLoopwise();
                        break;
                    case SamplerStyle.SimpleDouble:
                        cells[dis.Index.Index] = new PollCellSimple();
                        break;
                    default:
                        cells[dis.Index.Index] = new PollCellOther();
                        break;
                    }
                }
            }

        public void MatchValidate(IPollSet pollset)
        {
            // Checks periods 0 to PosPeriods-1 in order. A period whose sample count differs from
            // rowlength throws before the cells see its samplers.
            for (int i = 0; i < pollset.PosPeriods; i++)
            {
                IPoll p = pollset[i];
                if (p.RandomSample.Count != rowlength)
                    throw new InvalidOperationException();
                for (int j = 0; j < rowlength; j++)
                    this.cells[j].Match(p.RandomSample[new Int<Dispenser>(j)]);
            }
        }

        public void Write(BinaryWriter writer)
        {
            writer.Write(rowlength);
            writer.Write(MaxPeriods);
            for (int i = 0; i < rowlength; i++)
                cells[i].Write(writer);
        }

        public void Read(BinaryReader reader)
        {
            // The signature byte is consumed here to choose the cell type, and the cell's Read
            // then takes only its own payload. The cells array keeps its constructor length, so
            // the stored count must not exceed rowlength.
            int len = reader.ReadInt32();
            MaxPeriods = reader.ReadInt32();
            for (int i = 0; i < len; i++)
            {
                var sign = reader.ReadByte();
                switch (sign)
                {
                    case PollCellConstant.signature: this.cells[i] = new PollCellConstant();
                        break;
                    case PollCellLoopwise.signature: this.cells[i] = new PollCellLoopwise();
                        break;
                    case PollCellSimple.signature: this.cells[i] = new PollCellSimple();
                        break;
                    case PollCellOther.signature: this.cells[i] = new PollCellOther();
                        break;
                    default: throw new InvalidDataException();
                }
                this.cells[i].Read(reader);
            }
        }

        public void WritePollset(BinaryWriter writer, IPollSet pollset)
        {
            // One array is reused for every column, so a cell must be done with it when
            // WriteSampler returns. Output is column-major: all periods of column 0, then column
            // 1, and so on.
            ISampler[] smp = new ISampler[MaxPeriods];
            for (int i = 0; i < rowlength; i++)
            {
                var ix = new Int<Dispenser>(i);
                for (int j = 0; j < MaxPeriods; j++)
                    smp[j] = pollset[j].RandomSample[ix];
                cells[i].WriteSampler(writer, smp);
            }
        }
    }


    /// <summary>
    /// One column's storage: Write emits its signature byte and header data, Read takes the header
    /// data after the signature, and WriteSampler receives the column's sampler for each period.
    /// </summary>
    public abstract class PollCell
    {

        public abstract void Write(BinaryWriter writer);
        public abstract void Read(BinaryReader reader);
        public abstract void Match(ISampler sampler);
        public abstract void WriteSampler(BinaryWriter writer, ISampler[] samplerPerPeriod);
        public abstract void ReadSampler(BinaryReader reader, ISampler[] samplerPerPeriod);
        }


    public class PollCellConstant : PollCell
    {
        public const byte signature = 0x10;
        /// <summary>
        /// Only Read assigns it; otherwise Write stores the default 0.
        /// </summary>
        private double m_constant;

        public override void Write(BinaryWriter writer)
        {
            writer.Write(signature);
            writer.Write(m_constant);
        }

        public override void Read(BinaryReader reader)
        {
            m_constant = reader.ReadDouble();
        }

        public override void Match(ISampler sampler)
        {
        }

        /// <summary>
        /// Writes nothing per pollset; the column's value lives only in the structure header.
        /// </summary>
        public override void WriteSampler(BinaryWriter writer, ISampler[] samplerPerPeriod)
        {
        }

        public override void ReadSampler(BinaryReader reader, ISampler[] samplerPerPeriod)
        {
        }
    }

    public class PollCellLoopwise : PollCell {
        public const byte signature = 0x11;

        public override void Write(BinaryWriter writer)
        {
            writer.Write(signature);
        }

        public override void Read(BinaryReader reader)
        {
        }

        public override void Match(ISampler sampler)
        {
        }

        public override void WriteSampler(BinaryWriter writer, ISampler[] samplerPerPeriod) {
            // Stores only the period-0 value, one double per column, as this cell is chosen when
            // every drawing is per loop.
            writer.Write(((IDoubleSampler)samplerPerPeriod[0]).number);
            }

	    public override void ReadSampler(BinaryReader reader, ISampler[] samplerPerPeriod) {}
	    }

    public class PollCellSimple : PollCell
    {
        public const byte signature = 0x12;

        public override void Write(BinaryWriter writer)
        {
            writer.Write(signature);
        }

        public override void Read(BinaryReader reader)
        {
        }

        public override void Match(ISampler sampler)
        {
        }

        public override void WriteSampler(BinaryWriter writer, ISampler[] samplerPerPeriod)
        {
            // E.g. [0.5, 0.5, 0.5] writes 2 and 0.5, while [0.5, 0.7] writes 1, 0.5 and 0.7. A
            // single period, or any NaN, which never equals itself, takes the tag-1 path.
            if (samplerPerPeriod.Length > 1)
            {
                var d = ((IDoubleSampler) samplerPerPeriod[0]).number;
                var c = true;
                for (int i = 1; i < samplerPerPeriod.Length; i++)
                    if (((IDoubleSampler) samplerPerPeriod[i]).number != d)
                        { c = false; break; }
                if (c)
                {
                    writer.Write((byte)2);
                    writer.Write(d);
                    return;
                    }
                }
            writer.Write((byte)1);
            for (int j = 0; j < samplerPerPeriod.Length; j++)
                writer.Write(((IDoubleSampler) samplerPerPeriod[j]).number);
            }

	    public override void ReadSampler(BinaryReader reader, ISampler[] samplerPerPeriod) {}
	    }

    public class PollCellOther : PollCell
    {
        public const byte signature = 0x13;

        public override void Write(BinaryWriter writer)
        {
            writer.Write(signature);
        }

        public override void Read(BinaryReader reader)
        {
        }

        public override void Match(ISampler sampler)
        {
        }

        public override void WriteSampler(BinaryWriter writer, ISampler[] samplerPerPeriod)
        {
            // Each period gets a length prefix as in DestinyLifeSaving.EndLoop, but single values
            // get no special codes here.
            for (int j = 0; j < samplerPerPeriod.Length; j++)
            {
                var smp = samplerPerPeriod[j];
                if (smp.Length <= 127)
                    writer.Write((sbyte) smp.Length);
                else
                {
                    writer.Write((sbyte) -128);
                    writer.Write(smp.Length);
                }
                for (int k = 0; k < smp.Length; k++)
                    writer.Write(smp[k]);
            }
        }

        public override void ReadSampler(BinaryReader reader, ISampler[] samplerPerPeriod)
        {
        }
    }
}
