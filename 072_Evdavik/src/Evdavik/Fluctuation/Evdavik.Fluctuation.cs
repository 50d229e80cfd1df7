 // using dc=Evdavik.Destiny.Context;  (alias unused)
 using System;
 using Evdavik.Properties;
 using norlebex.Jitter;
 using Evdavik.Sim;
 using System.Linq;
 // using static Evdavik.Properties.extensions.PositionExtensions;  (nothing used from it)
using System.Collections.Generic;
using System.Diagnostics;

namespace Evdavik.Fluctuation{
    /// <summary>
    /// Contract for an elasticity: from a jitter source it creates an ElasticityImpact, which is
    /// what SimWirkung collects and combines.
    /// </summary>
    public interface IElast
    {         
        ElasticityImpact CreateElasticityImpact(IJitterSource source);
        IJitterSourceProvider SourceProvider
        {
            get;
        }
    }
    /// <summary>
    /// Exp is given the value 2, so the cast integers are 0 and 2 rather than 0 and 1; the alias
    /// names share those two values.
    /// </summary>
    public enum RFElastStyle:int
    {
        Mul = 0,
        Exp = 2,
        // names the risk factor effects (050, 059) use: Diff/Constant = multiplicative, Quot/Cumulative = exponential
        Diff = Mul, Constant = Mul, Quot = Exp, Cumulative = Exp
    }  
    public interface IJitterSourceProvider
    {
        IJitterSource CreateJitterSource(ICompetence competence);
    }
    public interface IInfluence
    {
        IPosition TargetPosition
        {
            get;
        }
    }
    /// <summary>
    /// Links a fluctuation target to the elasticities that act on it; ValidForAlternative lets a
    /// caller filter per alternative index.
    /// </summary>
    public interface IFluctuationImpact
    {
        Evdavik.Properties.StringID<norlebex.Jitter.Fluct> Target
        {
            get;
        }
        IEnumerable<IElast> ApplicableElasticities
        {
            get;
        }
        bool ValidForAlternative(int alternative);
    }
    public interface IFluctuation{
        Evdavik.Properties.StringID<norlebex.Jitter.Fluct> Name
        {
            get;
        }
        IInfluence[] Influences
        {
            get;
        }
        bool AllowNegative
        {
            get;
        }
    }  
    public enum FaktorCombination{
        Mul,//* (X1)*(1+x2)*(1+X3)*(1+x4) ...
        Add//+ (0.2+0.3+0.5+0.9)
    }
    /// <summary>
    /// Invokes code to enable fuzziness in models. This works similar to a transmission circuit. If the cirrcut is enabled, it activates
    /// a new value of Fluctuation. This value must be read by the subsequently called action code and applied.
    /// The set of activations therefore is a map from Fluctuations to actual values.
    /// </summary>
    [DebuggerDisplay("SimWirkung {m_fluctuation}")]
    public class SimWirkung{
        protected readonly StringID<norlebex.Jitter.Fluct> m_fluctuation;
        protected readonly ElasticityImpact[] m_mul;
        protected readonly ElasticityImpact[] m_add;
        protected readonly IActivity[] m_mul2;
        protected readonly IActivity[] m_add2;

        protected IPropertyAccessor<double> m_multiplier;
        protected bool m_allowNegative;
        protected FluctuationImpactEffect m_fie;
        /// <summary>
        ///  impacts for the given fluctuation. It can work out a Wirkung
        /// </summary>
        /// <param name="fluctuation">target fluctuation, that will be update by that wirkung</param>
        /// <param name="impacts">set of impacts in itself they have a target and well, both form the final wirkung</param>
        public SimWirkung(StringID<norlebex.Jitter.Fluct> fluctuation, IEnumerable<ElasticityImpact> impacts,bool AllowNegative, FluctuationImpactEffect fie)
        {
            if (impacts == null)
                throw new ArgumentNullException();
            m_fluctuation = fluctuation;
            // Impacts are split into four arrays by combination and by whether they also implement
            // IActivity; activity impacts are computed per call through Action, plain ones through
            // FaktorZeroBased.
            m_mul = impacts.Where(r=>r.Combination == FaktorCombination.Mul && !(r is IActivity)).ToArray();
            m_add = impacts.Where(r => r.Combination == FaktorCombination.Add && !(r is IActivity)).ToArray();
            m_mul2= impacts.Where(r => r.Combination == FaktorCombination.Mul).OfType<IActivity>().ToArray();
            m_add2= impacts.Where(r => r.Combination == FaktorCombination.Add).OfType<IActivity>().ToArray();
            // A SimWirkung with no impact of any kind is rejected, so every instance combines at
            // least one factor.
            if (m_mul.Length == 0 && m_add.Length == 0&&m_add2.Length==0&&m_mul2.Length==0)
                throw new InvalidOperationException();
            m_allowNegative = AllowNegative;
            m_fie = fie;
        }
        public StringID<norlebex.Jitter.Fluct> Fluctuation
        {
            get { return m_fluctuation; }
        }
        /// <summary>
        /// Initialize must run first, because it sets m_multiplier, which is written at the end of
        /// this method.
        /// </summary>
        public void Apply(ActionParameter param)
        {
            // Additive terms sum onto a base of 1.0 first, and only then is the sum scaled by each
            // multiplicative term as (1 + factor); for example adds 0.2 and 0.3 give 1.5, then a
            // mul of 0.1 gives 1.65.
            var value = 1.0;
            for (int i = 0; i < m_add.Length; i++) {
                value += m_add[i].FaktorZeroBased();
            }
            for (int i = 0; i < m_add2.Length; i++) {
                value += m_add2[i].Action(param);
            }
            // A negative additive sum is clamped to 0 and the multiplicative terms are skipped,
            // since any product of 0 stays 0; for example adds of -1.0 and -0.5 give -0.5, stored
            // as 0.
            if (value < 0)
                value = 0.0;
            else {
                for (int i = 0; i < m_mul.Length; i++) {
                    value *= 1.0 + m_mul[i].FaktorZeroBased();
                }
                for (int i = 0; i < m_mul2.Length; i++) {
                    value *= 1.0 + m_mul2[i].Action(param);
                }
            }
            // The value can still turn negative here when a multiplicative factor is below -1,
            // such as -1.5 making the term -0.5; only when negatives are disallowed is it clamped
            // to 0.
            if (!m_allowNegative)
                if (value < 0.0)
                    value = 0.0;
            // The result is stored per simulation period, so each Apply call overwrites only the
            // slot for param.simperiod.
            m_multiplier[param.simperiod] = value;
        }

        /// <summary>
        /// Activity impacts are initialized before the accessor is resolved; the accessor is looked
        /// up by the fluctuation's name in the simulation template.
        /// </summary>
        public void Initialize(ActionParameter param)
        {
            for (int i = 0; i < m_add2.Length; i++) {
                m_add2[i].Initialize(param);
            }
            for (int i = 0; i < m_mul2.Length; i++) {
                m_mul2[i].Initialize(param);
            }
            m_multiplier = m_fie.AccessorOf(param.SimTemplate,m_fluctuation.Name);
        }


        /// <summary>
        /// Registers a write claim on the position named setname, an underscore and the fluctuation
        /// name, then lets each activity impact add its own claims.
        /// </summary>
        public void Claim(EffectedPositions ep,string setname)
        {
            ep.Add(setname + "_" + m_fluctuation.Name, Evdavik.Properties.op.W, UInt16.MaxValue);
            foreach (var act in m_mul2)
                act.Claim(ep);
            foreach (var act in m_add2)
                act.Claim(ep);
        }
        /// <summary>
        /// Emits the combination as code lines using only the plain impacts in m_mul and m_add;
        /// activity impacts are not part of the output, and m_multiplier is formatted through its
        /// string form.
        /// </summary>
        public IEnumerable<string> ToCodeString()
        {
            List<string> code = new List<string>();
            code.Add("{");
            string funcmul = string.Join(" * ", m_mul.Select(x => "(" + x.ToCodeString() + ")"));
            // With additive terms the emitted code mirrors Apply: the sum is clamped to 0 when it
            // is not positive, and otherwise it is multiplied by the joined product when one
            // exists.
            if (m_add.Length != 0) {
                code.Add("double _sum");
                code.Add("_sum =1.0 + " + string.Join(" + ", m_add.Select(x => x.ToCodeString())));
                code.Add(string.Format("if (_sum <= 0.0) {0}=(0.0)", m_multiplier));
                if (m_mul.Length == 0)
                    code.Add(string.Format("else {0}=(_sum)", m_multiplier));
                else
                    code.Add(string.Format("else {0}=(_sum * {1})", m_multiplier, funcmul));
            }
            else {
                code.Add(string.Format("{0}=({1})", m_multiplier, funcmul));
            }
            code.Add("}");
            return code;
        }

        public override string ToString()
        {
            // Like ToCodeString, this lists only the plain multiplicative and additive impacts.
            return "SimWirkung " + m_fluctuation.Name + " " + string.Join("*", m_mul.Select(x => x.ToCodeString())) + " " + string.Join("+", m_add.Select(x => x.ToCodeString()));
        }
    }
    /// <summary>
    /// A computed impact: SimWirkung calls Initialize once per run, then uses the value from Action
    /// per period as a zero-based factor, added to the sum or applied as (1 + value).
    /// </summary>
    public interface IActivity{
        void Initialize(ActionParameter param);
        double Action(ActionParameter param);
        void Claim(EffectedPositions ep);
    }
}
namespace norlebex.Jitter {
    using System;

    /// <summary>
    /// Supplies a rate plus a code-string form of itself; IElast implementations build their
    /// impacts from it.
    /// </summary>
    public interface IJitterSource {
        double Rate {
            get;
        }                        
        string ToCodeString();
    }
}
