/*
 * Three sources that each take a risk factor name and describe its value as a code string. The
 * direct source resolves the name to m_rf in Initialize. The other two read the current polled
 * value at m_rf in Action and turn it into m_rate, so m_rf must be set before Action runs.
 */
using Evdavik.Destiny;
using Evdavik.Sim;
using System.Diagnostics;

namespace norlebex.Jitter
{
    /// <summary>
    /// Charakterisiert den Wert eines Risikofaktors (vom Ursprung zu Destiny) ohne bearbeitung (=RF) 
    /// (zum Beispiel der Einkommensindex aus destiny wird direkt verwendet)
    /// </summary>
    [DebuggerDisplay("JitterDestinySourceDirect {m_risikofaktor}")]
    public class JitterDestinySourceDirect : JitterDestinySource
    {
        public JitterDestinySourceDirect(string risikofaktor, ICompetence competence)
            : base(risikofaktor, competence)
        {
        }

        public override void Initialize(ActionParameter param)
        {
            // Resolves the risk factor name against the destiny once, so that later lookups use
            // m_rf.
            m_rf = param.destiny.FindSafe(m_risikofaktor);
        }

        public override string ToCodeString()
        {
            // The value is used unchanged, so the code string is just the factor name.
            return m_risikofaktor;
        }
    }

    [DebuggerDisplay("SimRFWirkungDiff1 {m_risikofaktor}")]
    public class SimRFWirkungDiff1 : JitterDestinySource
    {
        public SimRFWirkungDiff1(string risikofaktor, ICompetence competence)
            : base(risikofaktor, competence)
        {
        }

        public override void Action(ActionParameter param)
        {
            // Turns a factor into a difference, for example a poll value of 1.03 gives a rate of
            // 0.03; the cast throws unless param is a RandomParameter.
            m_rate = ((RandomParameter)param).CurrentPoll[m_rf] - 1.0;
        }

        public override string ToCodeString()
        {
            return m_risikofaktor + " - 1";
        }
    }

    [DebuggerDisplay("SimRFWirkungQuot0 {m_risikofaktor}")]
    public class SimRFWirkungQuot0 : JitterDestinySource
    {
        public SimRFWirkungQuot0(string risikofaktor, ICompetence competence)
            : base(risikofaktor, competence)
        {
        }

        public override void Action(ActionParameter param)
        {
            // Turns a rate into a factor, for example a poll value of 0.03 gives 1.03.
            m_rate = 1.0 + ((RandomParameter)param).CurrentPoll[m_rf];
        }

        public override string ToCodeString()
        {
            return "1 + " + m_risikofaktor;
        }
    }
}
