/*
 * Runs the registered sampling delegates at the start of each loop and each period, and renders
 * the inherited m_rn entries as text.
 */
using System.Text;

namespace Evdavik.Destiny
{
    public class DestinyLife : Destiny {
        private readonly object m_syncRoot2 = new object();

        public DestinyLife(DestinyComposer composer) : base(composer) { }
		public override void StartLoop(RandomParameter param) {
			
            // With no per-loop delegates the lock is skipped; otherwise they run in order under
            // m_syncRoot2, apart from the m_syncRoot that period sampling takes.
            if (m_perLoopSample.Length != 0) {
                lock (m_syncRoot2) {
                    for (var i = 0; i < m_perLoopSample.Length; i++) {
                        m_perLoopSample[i](param);
                        }
                    }
                }
			}

        public override void StartPeriod(RandomParameter param) {
            lock (m_syncRoot) {
                var alloc = m_perPeriodSample[param.Period];
                foreach (var func in alloc) {
                    func(param);
					}
				}
			}

        public override string ToString()
        {
            var res = new StringBuilder();
            for (var i = 0; i < m_rn.Length; i++) {
                // Each entry goes on its own line, indented by three spaces.
                res.AppendLine("   " + m_rn[i].ToString());
            }
            return res.ToString();
        }
    }
}
