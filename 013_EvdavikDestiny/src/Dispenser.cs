/*
 * Models a named random-number slot as an ordered chain of generations, each an allocator with a
 * sampling type and a drawing. The first generation's drawing type decides how Destiny draws the
 * dispenser. GetSkill walks the chain so that each allocator is asked for output in the form the
 * next one accepts as input. Each later allocator receives the previous one's actual output as
 * modifying input, and GetDrawSample keeps the non-null allocation functions that result.
 * Allocators added to a dispenser receive its index, which the composer uses to spot repeated
 * registrations.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Text;
using Evdavik.Basics;
// using Evdavik.Basics.Adapter;  (nothing used from it)
using Evdavik.Sim;

namespace Evdavik.Destiny
{
    [DebuggerDisplay("SampleGeneration {provider} {samplingtype} {drawing.type}")]
    public sealed class SampleGeneration
    {
        public readonly IAllocator provider;
        public AllocationType samplingtype;
        public readonly Destiny.Drawing drawing;

        internal SampleGeneration(IAllocator provider, AllocationType samplingtype, Destiny.Drawing drawing)
        {
            // Every generation has a provider; a null provider throws here.
            this.provider = provider ?? throw new ArgumentNullException("SP.Provider");
            this.samplingtype = samplingtype;
            this.drawing = drawing;
        }
    }

    public sealed partial class Dispenser
    {
        private readonly List<SampleGeneration> generations;
        private readonly Int<Dispenser> m_index;

        internal IEnumerable<SampleGeneration> Generations => generations;

        public ISampleBufferProvider Buffer { get; internal set; }
        public string Name { get; private set; }
        public Int<Dispenser> Index => m_index;


        /// <summary>
        /// A name is required. The allocator may be null, which leaves the dispenser without
        /// generations and without a buffer.
        /// </summary>
        public Dispenser(string name, IAllocator allocator, AllocationType sampling, Destiny.Drawing drawing, Int<Dispenser> Index)
        {
            if (string.IsNullOrEmpty(name)) throw new InvalidOperationException("missing dispenser name");

            Name = name;
            m_index = Index;
            generations = new List<SampleGeneration>();
            if (allocator != null)
            {
                // Stamping the index lets DestinyComposer.RegisterA return this dispenser's index
                // when the same allocator is registered again.
                allocator.Index = Index;
                generations.Add(new SampleGeneration(allocator, sampling, drawing));
                // An allocator that is also a buffer provider becomes the default buffer;
                // otherwise Buffer stays null until SetBuffer is called.
                Buffer = allocator as ISampleBufferProvider;
            }
        }

        internal void Rename(string newname)
        {
            Name = newname;
        }

        /// <summary>
        /// Calls take effect only where DEBUG is defined. The method throws when any generation's
        /// drawing type differs from that of the first generation.
        /// </summary>
        [Conditional("DEBUG")]
        public void CheckValid(string name=null)
        {
            foreach (var generation in generations)
            {
            }

            var f = generations.FirstOrDefault();
            if (f != null)
            {
                for (int i = 1; i < generations.Count; i++)
                    if (f.drawing.type!=generations[i].drawing.type)
                        throw new InvalidOperationException("Drawing type not the same for entire dispenser");
            }
        }

        public enum GenerationOrder
        {
            Append,
            Prepend
        }

        public void AddAllocator(IAllocator allocator, AllocationType sampling, Destiny.Drawing drawing)
        {
            if (allocator == null) throw new ArgumentNullException(nameof(Dispenser) + "." + nameof(AddAllocator));
            allocator.Index = Index;
            InsertGeneration(GenerationOrder.Append, new SampleGeneration(allocator, sampling, drawing));
        }

        public void InsertAllocator(GenerationOrder order, IAllocator allocator, AllocationType sampling, Destiny.Drawing drawing)
        {
            if (allocator == null) throw new ArgumentNullException(nameof(Dispenser) + "." + nameof(InsertAllocator));
            // Insertion accepts only PerPeriod and PerLoop drawings, so PerPeriodDistinct
            // generations come only from the constructor or AddAllocator.
            if (drawing.type!=Destiny.DrawingType.PerPeriod && drawing.type!=Destiny.DrawingType.PerLoop) throw new InvalidOperationException("InsertAllocator not perPeriod or perLoop");
            allocator.Index = Index;
            InsertGeneration(order, new SampleGeneration(allocator, sampling, drawing));
        }

        /// <summary>
        /// Leaves the dispenser with no generations, so Destiny then treats it as Manual and
        /// IsConst reports true.
        /// </summary>
        public void ClearGenerations()
        {
            generations.Clear();
        }

        public IEnumerable<IAllocator> GenerationProvider => generations.Select(s => s.provider);

        public IEnumerable<Destiny.Drawing> Drawings => generations.Select(d => d.drawing);

        /// <summary>
        /// Swaps the output flags for the matching input flags and keeps every other bit; for
        /// example, OutputUniform together with some other flag becomes InputUniform with that same
        /// flag.
        /// </summary>
        public static AllocationType SamplingOutputToInput(AllocationType output)
        {
            var input = output & ~(AllocationType.OutputUniform | AllocationType.OutputNormal);
            if ((output & AllocationType.OutputUniform) != 0) input |= AllocationType.InputUniform;
            if ((output & AllocationType.OutputNormal) != 0) input |= AllocationType.InputNormal;
            return input;
        }

        /// <summary>
        /// Inverse of SamplingOutputToInput: input flags become the matching output flags and other
        /// bits are kept.
        /// </summary>
        public static AllocationType SamplingInputToOutput(AllocationType input)
        {
            var output = input & ~( AllocationType.InputUniform |  AllocationType.InputNormal );
            if ((input & AllocationType.InputUniform) != 0) output |= AllocationType.OutputUniform;
            if ((input & AllocationType.InputNormal) != 0) output |= AllocationType.OutputNormal;
            return output;
        }


        public IEnumerable<AllocationFunction> GetDrawSample(IDispensation disp)
        {
            return GetSkill(disp).Where(x => x.allocation != null).Select(x => x.allocation);
        }

        /// <summary>
        /// Lazy: allocators are asked only while the sequence is enumerated, and each new
        /// enumeration asks them again.
        /// </summary>
        public IEnumerable<AllocationSkill> GetSkill(IDispensation disp)
        {
            var input = AllocationType.Drawing;

            for (int i = 0; i < generations.Count; i++)
            {
                // Example with two generations: the first is called with Drawing plus the output
                // forms of the second's input flags. The second then gets Modifying plus the input
                // forms of the output flags the first reported. The last generation gets no output
                // flags.
                var output =(i + 1 < generations.Count)
                    ? SamplingInputToOutput(
                        generations[i + 1].provider.AllocationType & AllocationType.Input)
                    : 0;
                var gen = generations[i].provider.GetAllocationSkill(input | output, disp);
                input = AllocationType.Modifying |
                        (SamplingOutputToInput(gen.allocationType) & AllocationType.Input);
                yield return gen;
            }
        }


        /// <summary>
        /// Uses only the PerPeriodDistinct generation with exactly this interval, calls it with
        /// Drawing alone without chaining it to others, and throws InvalidProgramException when no
        /// generation matches.
        /// </summary>
        public AllocationFunction GetDrawSample(int fromperiod, int toperiod, IDispensation disp)
        {
            var sg = generations.FirstOrDefault(x => x.drawing.type==Destiny.DrawingType.PerPeriodDistinct && x.drawing.fromperiod == fromperiod && x.drawing.toperiod == toperiod);
            if (sg!=null)return sg.provider.GetAllocationSkill( AllocationType.Drawing, disp).allocation;
            throw new InvalidProgramException("invalid range");
        }


        public override string ToString()
        {
            var sb = new StringBuilder();
            sb.AppendFormat("({1})RandomNumber: {0}; ", Name, Index.Index);
            foreach (var generation in generations)
            {
                if (generation.drawing.type==Destiny.DrawingType.PerPeriodDistinct)
                {
                    sb.AppendFormat("\r\n\tFrom Period {0} To Period {1}:",generation.drawing.fromperiod,generation.drawing.toperiod);
                }
                sb.AppendFormat("{0}=>{1}, ", generation.provider.ToString(), generation.samplingtype.ToString());
            }
            
            sb.AppendLine();
            return sb.ToString();
        }

        public string ShortContent()
        {
            return string.Join(";", generations.Select(x => x.provider.ToString()).ToArray());
        }

        /// <summary>
        /// True when every provider has all Constant bits set; a dispenser with no generations
        /// counts as constant.
        /// </summary>
        public bool IsConst => generations.All(x => ((x.provider.AllocationType & AllocationType.Constant) == AllocationType.Constant));
    }
}
