/*
 * Chooses which SimPrototype a simulated unit uses. DrawPrototype exposes the candidates with
 * their shares and a Draw method. ConstantPrototype always returns its single prototype.
 * RndPrototype builds a discrete distribution from the normalised shares and picks an entry with a
 * shared random generator. PriceState bundles a duration, a rent and an optional Nebenkosten
 * value.
 */
using Evdavik.Destiny;
using Evdavik.TimeSeries;
using System;
using System.Linq;

namespace norlebex.Immo.Simulation
{
    public struct PriceState
    {
        public readonly int Duration;
        public readonly double Miete;
        public readonly double? Nebenkosten;
        public PriceState(int Duration, double Miete, double? Nebenkosten)
        {
            this.Duration = Duration;
            this.Miete = Miete;
            this.Nebenkosten = Nebenkosten;
        }
    }
    public abstract class DrawPrototype
    {
        public abstract SimPrototype Draw();
        public abstract Prototype[] Prototypes { get; }
        protected DrawPrototype() { }
        public struct Prototype
        {
            public readonly SimPrototype  p;
            public readonly double share;
            public readonly int kind;
            /// <summary>
            /// The share must lie in (0, 1] and the prototype must have a Nutzungsart. kind is the
            /// position of that Nutzungsart's kind in the given StringIndex.
            /// </summary>
            public Prototype(SimPrototype p,double share,StringIndex kou)
            {
                if (p == null)
                    throw new ArgumentNullException("SimPrototype==null");
                if (share > 1 || share <= 0)
                    throw new ArgumentException();
                if (p.prototype.Nutzungsart == null)
                    throw new ArgumentException(string.Format("Prototyp  {0} hat keine Nutzungsart", p.id));
                this.p = p;
                this.share = share;
                this.kind = kou.SafeIndexOf(p.prototype.Nutzungsart.kind);
            }
        }
    }

    public class ConstantPrototype : DrawPrototype
    {
        SimPrototype m_const;
        Prototype[] m_all;
        public ConstantPrototype(SimPrototype sp, StringIndex kou)
        {
            m_const = sp;
            // The single prototype counts with share 1.
            m_all = new Prototype[] { new Prototype(sp, 1, kou) };
        }
        public override SimPrototype Draw()
        {
            return m_const;
        }

        public override Prototype[] Prototypes
        {
            get { return m_all; }
        }
    }

    public class RndPrototype : DrawPrototype
    {
        Evdavik.Destiny.Generator m_rnd;

        SchadensverteilungDiskret discr; // Dichtefunktion - kumulierte Verteilungsfunktion
        Prototype[] ol;   // Wert der Zufallsvariable

        /// <summary>
        /// Each section starts at the summed normalised shares of the entries before it. Shares
        /// 0.5, 0.3 and 0.2 give starts 0, 0.5 and 0.8; shares 0.2 and 0.2 give 0 and 0.5. The
        /// section value i is the index into ol.
        /// </summary>
        public RndPrototype(Evdavik.Destiny.Generator rnd, Prototype[] ol)
        {
            this.m_rnd = rnd;
            this.ol = ol;
            var sum = ol.Sum(x => x.share);
            var sec = new System.Collections.Generic.List<Evdavik.Destiny.SchadensverteilungDiskret.Section>();
            double lower = 0;   // Dichte 
            int i = 0;
            foreach (var y in ol)
            {
                if (y.share <= 0)
                    throw new ArgumentException(); //0 ist problematisch, weil keine echte diskrete Verteilung entsteht
                sec.Add(new Evdavik.Destiny.SchadensverteilungDiskret.Section(lower, i++));
                lower += y.share / sum;
            }
            this.discr = new Evdavik.Destiny.SchadensverteilungDiskret(sec.ToArray());
        }

        public override SimPrototype Draw()
        {
            int draw;
            // The generator may be shared, so the draw is taken under its lock. The section found
            // holds the index of the chosen prototype.
            lock (m_rnd)
                draw = m_rnd.Next();
            return ol[(int)this.discr.FindSection(draw)].p;
        }

        public override Prototype[] Prototypes
        {
            get { return ol; }
        }
    }
}
