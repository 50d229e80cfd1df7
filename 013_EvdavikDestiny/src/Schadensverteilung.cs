using System;
using static Evdavik.Central;
using Evdavik.Algebra;

namespace Evdavik.Destiny {
    /// <summary>
    /// Verteilung nach der Studentschen-Verteilung
    /// für eine Anzahl von Stichproben.
    /// </summary>
    public class StudentsTDistribution : IDistribution {

        private Generator m_Generator;
        private int nu;
        NormalDistribution normalDistribution;
        ChiSquareDistribution chiSquareDistribution;

        public Generator Generator {
            get { return m_Generator; }
            set {
                m_Generator = value;
                normalDistribution.Generator = value;
                chiSquareDistribution = new ChiSquareDistribution(value);
                UpdateHelpers();
            }
        }

        /// <summary>
        /// Anzahl der Freiheitsgrade (Anzahl der voneinander unabhängigen Stichproben)
        /// </summary>
        public int Nu {
            get { return nu; }
            // Values of zero or below are ignored and keep the previous degrees of freedom. A
            // valid value also updates the chi-square helper.
            set { if (IsValidNu(value)) { nu = value; UpdateHelpers(); } }
        }

        public StudentsTDistribution() : this(Central.Instance.Get<Randomizer>(Randomizer.Key).GetDefaultGenerator()) { }
        public StudentsTDistribution(Generator generator) {
            m_Generator = generator;
            nu = 1;
            // Both helpers share this generator. The normal helper is fixed to mean 0 and standard
            // deviation 1, and the chi-square helper takes its degrees of freedom from nu.
            normalDistribution = new NormalDistribution{ Generator = generator };
            normalDistribution.Mu = 0;
            normalDistribution.Sigma = 1;
            chiSquareDistribution = new ChiSquareDistribution(generator);
            UpdateHelpers();
        }

        public bool IsValidNu(int value) { return value > 0; }
        private void UpdateHelpers() {
            // Must run after every change of nu, otherwise the chi-square draw keeps the old
            // degrees of freedom.
            chiSquareDistribution.Alpha = nu;
        }

        public double Draw() {
            // t = Z / sqrt(V / nu), with Z standard normal and V chi-square with nu degrees of
            // freedom. Example: Z = 1.5, V = 9, nu = 4 gives 1.5 / 1.5 = 1.
            return normalDistribution.Draw() / Math.Sqrt(chiSquareDistribution.Draw() / Nu);
        }

        public double Draw(double niveau) {
            // There is no quantile function here, so drawing at a given level always throws.
            throw new NotSupportedException();
        }

        public double DrawLocked() {
            // The lock is held over both helper draws, so the normal and chi-square values form
            // one pair without other threads drawing in between.
            lock (m_Generator) {
                return normalDistribution.DrawLocked() / Math.Sqrt(chiSquareDistribution.DrawLocked() / Nu);
            }
        }
    }

    /// <summary>
    /// Dreiecksverteilung für einfache Fälle mit min, plan, max.
    /// Sie hat als Benutzerschnittstelle IDistribution.
    /// </summary>
    public class TriangularDistribution : IDistribution, IDistributionRange {

        /// <summary>
        /// Minimum der Dreiecksverteilung.
        /// </summary>
        protected readonly double m_min;
        /// <summary>
        /// Erwartungswert der Dreiecksverteilung. Independent unchanged value.
        /// </summary>
        protected readonly double m_plan;
        /// <summary>
        /// Maximum der Dreiecksverteilung.
        /// </summary>
        protected readonly double m_max;
        /// <summary>
        /// Verteilung des Middle-Wertes, (plan-min)/(max-min), zwischen [0,1)
        /// </summary>
        protected readonly double m_middle;
        /// <summary>
        /// Breite des ersten Dreiecks: (plan - min) * (max - min)
        /// </summary>
        protected readonly double m_planminwidth;
        /// <summary>
        /// Breite des zweiten Dreiecks: (plan - max) * (max - min).
        /// Der Wert ist negativ.
        /// </summary>
        protected readonly double m_planmaxwidth;

        /// <summary>
        /// Verteilung des Middle-Wertes, (plan-min)/(max-min), zwischen [0,MaximumInteger)
        /// </summary>
        protected readonly int i_middle;
        /// <summary>
        /// Breite des ersten Dreiecks: multipliziert des Intervalles aus [min - plan) mit dem generierten [0, MaximumInteger-1]
        /// gibt ins [min, plan) skaliert.
        /// </summary>
        protected readonly double i_planminwidth;
        /// <summary>
        /// Breite des zweiten Dreiecks: multipliziert des Intervalles aus [plan - max) mit dem generierten [0, MaximumInteger-1]
        /// gibt ins [plan, max) skaliert.
        /// Der Wert ist negativ
        /// </summary>
        protected readonly double i_planmaxwidth;

        /// <summary>
        /// Generator für Zufallszahlen. 
        /// Kann auch extern gesetzt werden.
        /// </summary>
        protected Generator m_Generator;

        /// <summary>
        /// Minimalwert der Dreiecksverteilung
        /// </summary>
        public double Min { get { return m_min; } }
        /// <summary>
        /// Planwert der Dreiecksverteilung
        /// </summary>
        public double Plan { get { return m_plan; } }
        /// <summary>
        /// Maximalwert der Dreiecksverteilung
        /// </summary>
        public double Max { get { return m_max; } }

        /// <summary>
        /// Erzeuge eine Dreiecksverteilung. Plan muss zwischen min und max liegen. 
        /// Ist min==max liegt eine Deltafunktion vor.
        /// </summary>
        /// <param name="min">Minimum der Verteilung</param>
        /// <param name="plan">Erwartungswert der Verteilung</param>
        /// <param name="max">Maximum der VErteilung</param>
        public static IDistribution Create(double min, double plan, double max) {
            // A rest of 0 skips the tail fitting, so min and max are the exact bounds.
            return Create(min, plan, max, 0);
        }

        public static IDistribution Create(double min, double plan, double max, double rest) {
            // Comparisons with NaN are false, so NaN inputs are rejected here as well.
            if (!(min <= plan && plan <= max)) {
                throw new ArgumentException("Min, Plan, Max, not in ascending order");
            }
            // Equal bounds give a point mass. An infinite plan is rejected instead of becoming a
            // Constant.
            if (min == max) {
                if (plan == double.NegativeInfinity || plan == double.PositiveInfinity || double.IsNaN(plan)) {
                    throw new ArgumentException(string.Format("TriangularDistribution, min=plan=max={0}", plan));
                } else {
                    return new Constant(plan);
                }
            } else {
                return new TriangularDistribution(min, plan, max, rest);
            }
        }

        /// <summary>
        /// Protected constructor for Triangular Distribution.
        /// </summary>
        protected TriangularDistribution(double min, double plan, double max, double rest) {
            // These checks repeat those of Create because derived classes can call this
            // constructor directly.
            if (min == max) {
                throw new NotSupportedException("Constant Triangular should not be created");
            }
            if (!(min <= plan && plan <= max)) {
                throw new ArgumentException("Min, Plan, Max, not in ascending order");
            }

            m_Generator = Central.Instance.Get<Randomizer>(Randomizer.Key).GetDefaultGenerator();

            // With rest > 0, min and max are treated as quantiles. The fit looks for bounds a <=
            // min and c >= max so that rest/2 of the mass lies below min and rest/2 lies above
            // max.
            if (min != max && rest > 0) {
                Triangular calc = new Triangular(plan, min, max, rest / 2);
                int cnt = 0;
                // At most five rounds, each narrowing the grid around the best point. If the
                // summed error stays at or above 1E-4, the best point of the last round is used
                // anyway.
                while (cnt < 5) {
                    calc.Run();
                    ++cnt;
                    if (Math.Abs(calc.ErrorA) + Math.Abs(calc.ErrorC) < 1E-4)
                        break;
                    calc.Finer();
                }
                m_min = calc.a;
                m_max = calc.c;
            }
            else {
                m_min = min;
                m_max = max;
            }
            m_plan = plan;
            // width > 0 here, because min < max and the fitting only widens the bounds.
            double width = m_max - m_min;
            // Example: min 0, plan 2, max 10 gives middle 0.2, planminwidth 20 and planmaxwidth
            // -80.
            m_middle = (m_plan - m_min) / width;
            m_planminwidth = (m_plan - m_min) * width;
            m_planmaxwidth = (m_plan - m_max) * width;

            // Same values for integer levels, with int.MaxValue in the role of level 1. The cast
            // truncates toward zero.
            i_middle = (int)(m_middle * int.MaxValue);
            i_planminwidth = m_planminwidth * 1.0 / int.MaxValue;
            i_planmaxwidth = m_planmaxwidth * 1.0 / int.MaxValue;
        }

        /// <summary>
        /// Access to the random generator. 
        /// This can be a seeded generator or some sophisticated generator.
        /// </summary>
        public Generator Generator {
            get { return m_Generator; }
            set { m_Generator = value; }
        }

        /// <summary>
        /// Erzeuge einen dreiecksverteilten Wert. Thread-unsafe.
        /// </summary>
        public virtual double Draw() {

            // The generator may return 1.0, which maps to the maximum.
            return Draw(m_Generator.NextDouble());
        }

        /// <summary>
        /// Erzeuge einen dreiecksverteilten Wert. Thread-safe.
        /// </summary>
        public double DrawLocked() {
            // Only the generator call is locked, because the mapping reads readonly fields only.
            double d;
            lock (m_Generator) {
                d = m_Generator.NextDouble();
            }
            return Draw(d);
        }

        /// <summary>
        /// Erzeuge einen dreiecksverterilen Wert bei gegebenem Niveau.
        /// </summary>
        public double Draw(double niveau) {
            // Inverse distribution function. On the right branch both factors are negative, so the
            // product is positive. With the example above, level 0.2 gives 2 and level 0.6 gives
            // 10 - sqrt(32), about 4.34. Levels outside [0, 1] give NaN.
            if (niveau <= m_middle)
                return m_min + Math.Sqrt(niveau * m_planminwidth);
            else
                return m_max - Math.Sqrt((niveau - 1) * m_planmaxwidth);
        }

        /// <summary>
        /// Erzeuge einen dreiecksverterilen Wert bei gegebenem Niveau.
        /// </summary>
        public double Draw(int niveau) {
            // The second branch only sees niveau > i_middle >= 0, so niveau - int.MaxValue cannot
            // overflow.
            if (niveau <= i_middle)
                return m_min + Math.Sqrt(niveau * i_planminwidth);
            else
                return m_max - Math.Sqrt((niveau - int.MaxValue) * i_planmaxwidth);
        }

        public override string ToString() {
            return string.Format("=Dreieckverteilt Min={0}, Plan={1}, Max={2}, Middle=(plan-min)/(max-min)={3}, PlanMinWidth=(plan-min)*(max-min)={4}, PlanMaxWidth=(plan-max)*(max-min)={5}"
                , m_min, m_plan, m_max, m_middle, m_planminwidth, m_planmaxwidth);
        }

        /// <summary>
        /// Empfehlung für die Mindestanzahl der Ziehungen
        /// </summary>
        public int MinimumSample() { return 10000; }

        /// <summary>
        /// After tail fitting, these and Min/Max report the fitted bounds, not the values passed to
        /// Create.
        /// </summary>
        public double Minimum { get { return m_min; } }

        public double Maximum { get { return m_max; } }
    }

    /// <summary>
    /// Berechnet aus zwei Randbedingungen und einer Vorgabe alpha
    /// die die Parameter a und c einer Dreiecksverteilung
    /// </summary>
    public class Triangular {
        /// <summary>
        /// Searches triangle bounds a and c around peak b so that the distribution function is
        /// alpha at qa and 1 - alpha at qc.
        /// </summary>
        protected double m_b;
        protected double m_qa;
        protected double m_qc;
        protected double m_alpha;
        protected double m_amin;
        protected double m_amax;
        protected double m_cmin;
        protected double m_cmax;
        protected int m_steps;
        protected double m_minimuma;
        protected double m_minimumc;


        /// <summary>
        /// Constructor with boundaries for unknows a and c, 
        /// and the value b for both and q(a),q(c) and the admissible error alpha.
        /// </summary>
        /// <param name="b">Parameter where q(a) = q(c) = b</param>
        /// <param name="qa">q(a) should be close to this value</param>
        /// <param name="qc">q(c) should be close to this value</param>
        /// <param name="alpha">The alpha value should be this</param>
        public Triangular(double b, double qa, double qc, double alpha)
        {
            m_b = b;
            m_qa = qa;
            m_qc = qc;
            m_alpha = alpha;

            // a is searched in [max(qa - (qc - qa), 0), qa], without the 0 floor when qa is
            // negative. When b == qa there is no left tail,
            // and the range collapses to qa. Example: qa 2, qc 10 gives a in [0, 2].
            if (b == qa)
                m_amin = qa;
            else
                m_amin = m_qa < 0 ? m_qa - (m_qc - m_qa) : Math.Max(m_qa - (m_qc - m_qa), 0);
            m_amax = qa;

            m_cmin = qc;
            // c is searched in [qc, qc + (qc - qa)], collapsing to qc when b == qc. In the example
            // above, c lies in [10, 18].
            if (b == qc) 
                m_cmax = qc;
            else
                m_cmax = m_qc + (m_qc - m_qa);

            // Each round evaluates a grid of up to 50 x 50 points.
            m_steps = 50;
        }

        public void Run()
        {
            double minimum = float.MaxValue;
            double a, c, v;
            double astep = (m_amax - m_amin) / m_steps;
            double cstep = (m_cmax - m_cmin) / m_steps;
            int asteps;
            int csteps;
            // A collapsed range is visited once instead of 50 times at the same point.
            if (m_amin == m_amax)
                asteps = 1;
            else
                asteps = m_steps;

            if (m_cmin == m_cmax)
                csteps = 1;
            else
                csteps = m_steps;

            // a walks down from amax and c walks up from cmin. adiff, cdiff and upper follow the
            // steps instead of being recomputed.
            a = m_amax;
            double adiff = m_qa - a;
            for (int i = asteps; i > 0; i--)
            {
                double lower;
                // a == b would divide by zero, and the left tail then has no mass.
                if (m_b == a)
                    lower = 0;
                else
                    lower = adiff * adiff / (m_b - a);
                c = m_cmin;
                double cdiff = c - m_qc;
                double upper = c - a;
                for (int j = csteps; j > 0; j--)
                {
                    // lower / upper is the distribution function at qa, so e is its deviation from
                    // alpha.
                    double e = lower / upper - m_alpha;
                    // c == b would divide by zero, and the right tail then has no mass.
                    if (m_b == c)
                        v = 0;
                    else
                        v = cdiff*cdiff/ upper / (m_b - c) + m_alpha;
                    // Squared total error. The point with the smallest error keeps its a and c.
                    double where = e*e + v*v;
                    if (where < minimum)
                    {
                        minimum = where;
                        m_minimuma = a;
                        m_minimumc = c;
                    }
                    c += cstep;
                    cdiff += cstep;
                    upper += cstep;
                }
                a -= astep;
                adiff += astep;
            }
        }

        public void Finer()
        {
            // The old step widths are taken before the ranges are overwritten. The new ranges
            // reach two steps to each side of the best point, with a kept in [0, qa] (or above the
            // current lower bound when that is negative) and c kept at least qc.
            double astep = (m_amax - m_amin) / m_steps;
            double cstep = (m_cmax - m_cmin) / m_steps;
            m_amin = Math.Max(Math.Min(0.0, m_amin), m_minimuma - 2 * astep);
            m_amax = Math.Min(m_qa, m_minimuma + 2 * astep);
            m_cmin = Math.Max(m_qc, m_minimumc - 2 * cstep);
            m_cmax = m_minimumc + 2 * cstep;
        }

        public double a { get { return m_minimuma; } }
        public double c { get { return m_minimumc; } }


        /// <summary>
        /// Distribution function of triangle (a, b, c) at qa and at qc for the best point. ErrorA
        /// counts as zero when qa is 0 or equals b, and ErrorC counts as zero when qc equals b.
        /// </summary>
        public double Qa { get { return (m_qa - m_minimuma) * (m_qa - m_minimuma) / (m_minimumc - m_minimuma) / (m_b - m_minimuma); } }
        public double Qc { get { return 1 - (m_minimumc - m_qc) * (m_minimumc - m_qc) / (m_minimumc - m_minimuma) / (m_minimumc - m_b); } }

        /// <summary>
        /// Rückgabe des Fehler bei der Berechnung von a
        /// </summary>
        public double ErrorA { get { return (m_qa == 0 || m_qa == m_b) ? 0 : Qa - m_alpha; } }

        /// <summary>
        /// Rückgabe des Fehler bei der Berechnung von c
        /// </summary>
        public double ErrorC { get { return (m_qc == m_b) ? 0 : Qc - (1-m_alpha); } }
    }
}
