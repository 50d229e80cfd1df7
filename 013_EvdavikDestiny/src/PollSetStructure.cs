/*
 * Describes the layout of one poll row, one PollCell per dispenser index, and writes that layout
 * and the samples of a poll set in binary form. The constructor picks each cell's kind from the
 * dispenser's sampler style, and Write and Read store the kinds as signature bytes. WritePollset
 * hands each cell the samplers of its index across all periods, so the cell decides how compactly
 * to encode them.
 */
using System;
using System.Linq;
using System.IO;

namespace Evdavik.Destiny
{
	public class PollSetStructure
	{
		public int MaxPeriods {get; set; }

		readonly int rowlength;
		readonly PollCell[] cells;

		public PollSetStructure(IDestinyDefinition definition)
		{
			rowlength = definition.RowLength;
			cells = new PollCell[rowlength];
			// Cells are placed by dispenser index; an index that no dispenser reports stays null.
			foreach (var item in definition.GetDispenser())
			{
				SamplerStyle style = item.Buffer.StyleOfSampler;
				if (style.HasFlag(SamplerStyle.SimpleDouble))
				{
					// A SimpleDouble dispenser with at least one drawing, all of them per loop, is
					// treated as Loopwise.
					if (item.Drawings.Any() && item.Drawings.All(x => x.type == Destiny.DrawingType.PerLoop))
						style = SamplerStyle.SimpleDouble | SamplerStyle.Loopwise;
				}
				// The cases match exact flag combinations, so SimpleDouble with any further flag
				// falls to the default and becomes PollCellOther.
				switch (style)
				{
					case SamplerStyle.SimpleDouble|SamplerStyle.Constant:
						this.cells[item.Index.Index] = new PollCellConstant();
						break;
					case SamplerStyle.SimpleDouble|SamplerStyle.Loopwise:
						this.cells[item.Index.Index] = new PollCellLoopwise();
						break;
					case SamplerStyle.SimpleDouble:
						this.cells[item.Index.Index] = new PollCellSimple();
						break;
					default:
						this.cells[item.Index.Index] = new PollCellOther();
						break;
				}
			}

		}
		
		public void MatchValidate(IPollSet pollset)
		{
			// Only the first PosPeriods polls are checked, and each must have exactly rowlength
			// samplers.
			for (int i = 0; i < pollset.PosPeriods; i++)
			{
				IPoll poll = pollset[i]; 
				if (poll.RandomSample.Count != this.rowlength)
					throw new System.InvalidOperationException();
				for (int j = 0; j < this.rowlength; j++)
				{
					this.cells[j].Match(poll.RandomSample[new Int<Dispenser>(j)]);
				}
			}
		}

		public void Write(BinaryWriter writer)
		{
			// The layout is row length and MaxPeriods as 32-bit ints, then each cell's signature
			// byte followed by its own data.
			writer.Write(this.rowlength);
			writer.Write(this.MaxPeriods);
			for (int i = 0; i < this.rowlength; i++)
				this.cells[i].Write(writer);
		}

		public void Read(BinaryReader reader)
		{
			int rowlength = reader.ReadInt32();
			this.MaxPeriods = reader.ReadInt32();
			for (int i = 0; i < rowlength; i++)
			{
				// The signature byte is consumed here, so each cell's Read starts at the data
				// after it.
				int signature = reader.ReadByte();
				switch (signature)
				{
					case PollCellConstant.signature:
						this.cells[i] = new PollCellConstant();
						break;
					case PollCellLoopwise.signature:
						this.cells[i] = new PollCellLoopwise();
						break;
					case PollCellSimple.signature:
						this.cells[i] = new PollCellSimple();
						break;
					case PollCellOther.signature:
						this.cells[i] = new PollCellOther();
						break;
					default:
						throw new InvalidDataException();
				}
				this.cells[i].Read(reader);
			}
		}

		public void WritePollset(BinaryWriter writer, IPollSet pollset)
		{
			// MaxPeriods must be set before this call. One array is reused for every index, filled
			// with the samplers of periods 0 to MaxPeriods-1.
			ISampler[] row = new ISampler[MaxPeriods];
				
			for (int i = 0; i < rowlength; i++)
			{
				Int<Dispenser> rn = new Int<Dispenser>(i);
				for (int j = 0; j < MaxPeriods; j++)
					row[j] = pollset[j].RandomSample[rn];
				cells[i].WriteSampler(writer, row);
			}
		}
	}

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
		double m_constant;
		public override void Write(BinaryWriter writer)
		{
			writer.Write((byte) signature);
			writer.Write(this.m_constant);
		}

		public override void Read(BinaryReader reader)
		{
			// Reads only the constant, matching the bytes Write puts after the signature.
			m_constant = reader.ReadDouble();
		}

		public override void WriteSampler(BinaryWriter writer, ISampler[] samplerPerPeriod)
		{
		}

		public override void Match(ISampler sampler)
		{
		}

		public override void ReadSampler(BinaryReader reader, ISampler[] samplerPerPeriod)
		{
		}
	}
	public class PollCellLoopwise : PollCell
	{
		public const byte signature = 0x11;
		public override void Write(BinaryWriter writer)
		{
			writer.Write((byte) signature);
		}

		public override void Read(BinaryReader reader)
		{
			
		}

		public override void WriteSampler(BinaryWriter writer, ISampler[] samplerPerPeriod)
		{
			// Only the period-0 number is written, one value per loop for this cell kind.
			writer.Write(((IDoubleSampler)samplerPerPeriod[0]).number);
		}

		public override void Match(ISampler sampler)
		{
		}

		public override void ReadSampler(BinaryReader reader, ISampler[] samplerPerPeriod)
		{
		}
	}

	public class PollCellSimple : PollCell
	{
		public const byte signature = 0x12;
		public override void Write(BinaryWriter writer)
		{
			writer.Write((byte) signature);
		}

		public override void Read(BinaryReader reader)
		{
			
		}

		public override void Match(ISampler sampler)
		{
		}

		public override void WriteSampler(BinaryWriter writer, ISampler[] samplerPerPeriod)
		{
			// When there are two or more periods and all numbers are equal, tag 2 and the single
			// value are written; for example 0.5, 0.5, 0.5 takes 9 bytes instead of 25 with tag 1.
			// NaN never compares equal, so a row containing NaN is always written in full.
			if (samplerPerPeriod.Length > 1)
			{
				double value = ((IDoubleSampler) samplerPerPeriod[0]).number;
				bool constant = true;
				for (int i = 1; i < samplerPerPeriod.Length; i++)
					if (((IDoubleSampler) samplerPerPeriod[i]).number != value)
					{
						constant = false;
						break;
					}
				if (constant)
				{
					writer.Write((byte) 2);
					writer.Write(value);
					return;
				}
			}
			writer.Write((byte) 1);
			for (int i = 0; i < samplerPerPeriod.Length; i++)
				writer.Write(((IDoubleSampler) samplerPerPeriod[i]).number);
		}

		public override void ReadSampler(BinaryReader reader, ISampler[] samplerPerPeriod)
		{
		}
	}

	public class PollCellOther : PollCell
	{
		public const byte signature = 0x13;
		public override void Write(BinaryWriter writer)
		{
			writer.Write((byte) signature);
		}

		public override void Read(BinaryReader reader)
		{
			
		}

		public override void Match(ISampler sampler)
		{
		}


		public override void WriteSampler(BinaryWriter writer, ISampler[] samplerPerPeriod)
		{
			for (int i = 0; i < samplerPerPeriod.Length; i++)
			{
				ISampler sampler = samplerPerPeriod[i];
				// Uses the same length prefix as the loop records: one byte up to 127, otherwise
				// -128 and the full length, then each value.
				if (sampler.Length <= 127)
					writer.Write((sbyte) sampler.Length);
				else
				{
					writer.Write((sbyte) -128);
					writer.Write(sampler.Length);
				}
				for (int j = 0; j < sampler.Length; j++)
					writer.Write(sampler[j]);
			}
		}

		public override void ReadSampler(BinaryReader reader, ISampler[] samplerPerPeriod)
		{
		}
	}
}
