using System;
using System.Collections.Generic;

namespace norlebex.KreditSpiegel
{
    /// <summary>
    /// Enumerator der Phasen und den REPs nach den Phasenenden.
    /// </summary>
    public class PhaseEnumerator : IEnumerator<PhaseAbsolute>, IEnumerable<PhaseAbsolute>
    {
        private bool disposedValue;

        protected int m_index;
        protected Kreditphasen m_kr;
        protected PhaseAbsolute m_pa;
        protected ZinsParam m_zp;

        public PhaseEnumerator( Kreditphasen kr, ZinsParam zp )
        {
            m_kr = kr;
            m_pa = new PhaseAbsolute();
            m_pa.Kredit = kr.kredit;
            m_pa.KreditBegin = m_kr.anfang;
            m_zp = zp;
            Reset();
        }

        public void Dispose()
        {
            Dispose(disposing: true);
            GC.SuppressFinalize(this);
        }

        protected virtual void Dispose(bool disposing)
        {
            disposedValue = true;
        }

        /// <summary>
        /// Liefert Phasenbeginn und REP jeder Phase als Textzeilen.
        /// </summary>
        public List<string> DumpString()
        {
            var retVal= new List<string>() { "Dump" };
            // This continues from the current index, so it lists all phases only after a Reset.
            foreach (var p in this)
                retVal.Add(
                    String.Format("{2}: PhaseBegin={0}, REP={1}", p.PhaseBegin.ToShortDateString(),p.RestschuldEndeVorphase,m_pa.Phase.GetType().ToString())
                );
            return retVal;
        }

        /// <summary>
        /// Standard-IEnumerator-Stuff. Für C#...
        /// </summary>
        public IEnumerator<PhaseAbsolute> GetEnumerator()
        {
            // GetEnumerator returns this object and does not call Reset, so every foreach shares
            // m_index; a full second pass needs Reset first.
            return this;
        }

        /// <summary>
        /// Standard-IEnumerator-Stuff. Für C#...
        /// </summary>
        public bool MoveNext()
        {
            if( m_index >= m_kr.Length )
            { // hier enden wir, wenn nach der letzten Phase gefragt wird.
                if( m_pa.Phase == null )
                    return false;
                DateTime datum;
                if( m_pa.Phase.TotalLength.IsEmpty )
                    // es wird nach der letzten Phase gefragt
                    datum= m_pa.PhaseBegin;
                else
                    // es wird nach dem Ende einer unendlich langen Phase gefragt
                    datum= ((norlebex.Divers.Interval)(m_pa.Phase.TotalLength.Absolute( m_kr.kredit.kalender, m_pa.PhaseBegin ))).ende;
                m_pa.RestschuldEndeVorphase= m_pa.Phase.Restschuld( m_pa, datum, m_zp );
                // After false, Current still holds the debt left at the end of the last phase in
                // RestschuldEndeVorphase, with Phase set to null.
                m_pa.Phase= null;
                return false;
            }

            if( m_index == 0 )
            {
                // The first phase has no previous phase, so its REP is the nominal amount.
                m_pa.RestschuldEndeVorphase  = m_kr.kredit.nominal;
                m_pa.PhaseBegin              = m_kr.anfang;
            }
            else
            {// berechne die Restschuld am Ende der Phase m_index-1
                 DateTime datum;
                 if( m_pa.Phase.TotalLength.IsEmpty )
                    // es wird nach der letzten Phase gefragt
                    datum= m_pa.PhaseBegin;
                else
                    // es wird nach dem Ende einer unendlich langen Phase gefragt
                    datum= ((norlebex.Divers.Interval)(m_pa.Phase.TotalLength.Absolute( m_kr.kredit.kalender, m_pa.PhaseBegin ))).ende;
                // This must run before Phase and PhaseBegin are overwritten below, because
                // Restschuld reads the previous phase from m_pa.
                m_pa.RestschuldEndeVorphase= m_pa.Phase.Restschuld(m_pa,datum,m_zp);

                // neuer Phasenbeginn
                if( (m_kr.phasen[m_index].TotalLength.IsEmpty && ( m_kr.phasen[m_index] is PhaseSchluss)) ||
                    (m_pa.Phase!=null && m_pa.Phase.TotalLength.IsEmpty)
                  )
                    // ES ist die letzte Phase. Der Phasenbeginn der letzten Phase ist auch das Phasenende der Vorphase
                    m_pa.PhaseBegin= datum;
                else
                    m_pa.PhaseBegin= datum.AddDays(1);
            }
            m_pa.Phase = m_kr.phasen[m_index];
            ++m_index;
            return true;
        }

        /// <summary>
        /// Standard-IEnumerator-Stuff. Für C#...
        /// </summary>
        public void Reset()
        {
            m_index = 0;
        }

        /// <summary>
        /// Standard-IEnumerator-Stuff. Für C#...
        /// </summary>
        public PhaseAbsolute Current
        {
            get
            {
                // This is always the same PhaseAbsolute instance, changed in place by MoveNext, so
                // a kept reference shows later phases.
                return m_pa;
            }
        }

        /// <summary>
        /// Standard-IEnumerator-Stuff. Für C#...
        /// </summary>
        object System.Collections.IEnumerator.Current
        {
            get
            {
                return Current;
            }
        }

        /// <summary>
        /// Standard-IEnumerator-Stuff. Für C#...
        /// </summary>
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }

    }
}
