/*
 * Collects the shared inputs of a valuation for one alternative: document parameters, its
 * simulation results, risk amounts, the result reference and a WACC per simulated year, computed
 * once in the constructor. The accessors expose these to the valuation methods, and WACC(index)
 * reads the precomputed table.
 */
using teldarel.data;
using Evdavik.Aggr;

namespace norlebex.UWert
{
   /// <summary>
   /// Gemeinsame Daten der Unternehmenswertmethoden (WACC, Risikomengen, Phasenlängen).
   /// </summary>
   public class Unternehmenswertmodell
   {
      private readonly UWDocument m_doc;
      private readonly XRisikomengen m_ekb;
      private readonly Ergebnisbezug m_ergebnisbezug;
      private readonly SimResultAlternative m_ms;
      private readonly UnternehmenswertParameter m_uw;
      private readonly double[] m_wacc;
      private readonly string m_waccTypText;
      private readonly WachstumsParameter m_wp;
      private readonly Evdavik.Aggr.Lengths lengths;

      public Unternehmenswertmodell( norlebex.UWert.UWDocument doc, int Alternative, Lengths lengths )
      {
         m_uw = doc.UWParameter;
         m_wp = doc.Wachstum;
         m_doc = doc;
         m_ms = doc.SimResultAlternative( Alternative );
         this.lengths = lengths;
         // Risikomengen is built through a factory delegate handed to XRisikomengen, and ekb reads
         // it back through EKB; the flag passes whether phase 0 has zero length.
         m_ekb = new XRisikomengen( () => new Risikomengen( doc, ms, ms.Lengths.phase0 == 0 ) );
         var w = norlebex.UWert.WACC.CreateWACC( doc, ms, m_uw, m_wp, doc.Planungen.Length );

         // The table spans phase 0 from the lengths argument, phase 1 from the growth parameters
         // and phase 2 from the simulation lengths, e.g. 1 + 5 + 1 = 7 entries; lengths must be
         // assigned before this line, since LaengePhase0 reads it.
         m_wacc = new double[LaengePhase0 + m_wp.LaengePhase1 + ms.Lengths.phase2];
         for( int i = 0; i < m_wacc.Length; ++i )
            m_wacc[i] = w.wacc( new WACCParamPerSimYear( m_ms, m_ekb, i ) );

         m_waccTypText = w.TypText;
         m_ergebnisbezug = norlebex.UWert.Ergebnisbezug.Create( m_uw, m_ms );
      }


      public string SpannePhase0()
      {
         return lengths.SpannePhase0();
      }


      public string SpannePhase1()
      {
         return lengths.SpannePhase1();
      }

      public string SpannePhase2()
      {
         return lengths.SpannePhase2();
      }

      #region Properties
      public string bezeichnung
      {
         get { return first.bezeichnung; }
      }

      public Risikomengen ekb
      {
         get { return m_ekb.EKB; }
      }

      public Ergebnisbezug Ergebnisbezug
      {
         get { return m_ergebnisbezug; }
      }

      /// <summary>
      /// Returns the plan entry from Planungen.letzter(), which bezeichnung also reads.
      /// </summary>
      public teldarel.data.Jahresabschluss first
      {
         get { return m_doc.Planungen.letzter(); }
      }

      public int LaengePhase0
      {
         get { return lengths.phase0; }
      }

      public SimResultAlternative ms
      {
         get { return m_ms; }
      }

      public string stichtag
      {
         // Formatted with ToShortDateString, so the text follows the current culture.
         get { return m_doc.Jahresabschluesse.letzter().enddate.ToShortDateString(); }
      }

      public UnternehmenswertParameter u
      {
         get { return m_uw; }
      }

      public UWDocument UWDocument
      {
         get { return m_doc; }
      }

      public WachstumsParameter w
      {
         get { return m_wp; }
      }

      public double WACC( int index )
      {
         // Indexes at or beyond the table length give NaN instead of throwing.
         if( index >= m_wacc.Length )
            return double.NaN;

         return m_wacc[index];
      }

      /// <summary>
      /// Gibt den Typtext des WACC aus.
      /// </summary>
      public string WACCTypeText
      {
         get { return m_waccTypText; }
      }

      #endregion

   } // end of class
} // end of namespace
