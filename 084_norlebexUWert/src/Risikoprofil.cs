/*
 * Computes the present value of a simulated result position over a planning horizon, plus a
 * growing-perpetuity terminal value, in one of three variants chosen from the personal-tax
 * settings. RisikoprofilComponent picks the variant at setup and attaches it as a result only in
 * the last simulated period. Each variant must get Initialize before GetValue, because the
 * position accessors and the abort stage are resolved there. Claim registers the positions it
 * reads, and Clone rebuilds an uninitialized copy from the stored parameters.
 */
using System;
using Evdavik;
using Evdavik.Properties;
using Evdavik.Aggr;
using Evdavik.Sim;
using Evdavik.Documents;
using Evdavik.Services;

namespace norlebex.UWert
{
   public class RisikoprofilComponent : SimComponent
   {
      protected RisikoprofilZahlung m_rp;

      public override void CreateComponent( SimSetup setup )
      {
         var doc = new UWDocument( setup.Context.Get<IDocument>( Ctx.Document ) );
         var uw = doc.UWParameter;
         // Caps the terminal-value period at MaxPeriods - 1, the same last period that
         // CreateEffects uses.
         int tvperiod = Math.Min( setup.MaxPeriods - 1, doc.TVPeriod );

         if( !uw.PersoenlicheSteuer.Enabled )
         {
            m_rp = new RisikoprofilZahlung( uw.Risikoprofil.Bemessung,
               uw.rlz, doc.Wachstum.WachstumsrateUmsatz2, tvperiod );
         }
         else if( uw.PersoenlicheSteuer.Verkaufsart == Verkaufstyp.Fiktiv )
         {
            m_rp = new RisikoprofilZahlungNachPslSteuerFiktiv( uw.Risikoprofil.Bemessung, uw.rlz, doc.Wachstum.WachstumsrateUmsatz2, tvperiod,
               uw.PersoenlicheSteuer.PslSteuer, uw.PersoenlicheSteuer.VerkaufsSteuer );
         }
         else
         {
            // For a real sale the Endwert year becomes the sale period; -1 matches no loop index,
            // so the terminal value is used instead.
            m_rp = new RisikoprofilZahlungNachPslSteuer( uw.Risikoprofil.Bemessung, uw.rlz, doc.Wachstum.WachstumsrateUmsatz2, tvperiod,
               uw.PersoenlicheSteuer.PslSteuer, uw.PersoenlicheSteuer.VerkaufsSteuer,
               ( uw.PersoenlicheSteuer.Verkaufsart == Verkaufstyp.Real ? uw.Endwert.Year : -1 ) );
         }
      }

      public override void CreateEffects( SimSetup setup, AlternativePeriod ini )
      {
         if( ini.Period == setup.MaxPeriods - 1 )
            ini.AddResult( new RisikoprofilResult( m_rp, Positionen.Risikoprofil ) );
      }
   }

   public class RisikoprofilZahlung : IValueSource<double>
   {
      protected readonly string m_position;
      protected readonly int m_tvperiod;
      protected readonly double m_rlz1, m_rlzw2;

      protected IDType<Stage> m_aborted;
      protected IPropertyAccessor<double> m_ergebnis;
      protected IPropertyAccessor<double> m_ce;
      protected IPropertyAccessor<double> m_ekq;

      protected readonly bool m_EquityBewertung;
      protected readonly bool m_CorrectCEInvest;
      protected readonly bool m_OhneNBV;
      protected readonly double m_w2;

      public RisikoprofilZahlung( Bemessungsgrundlage position, double rlz, double w2, int tvperiod )
      {
         m_position = (string)position.member;
         // Keeps 1 + rlz as the per-period discount factor and rlz - w2 as the perpetuity
         // denominator; rlz must exceed w2 or construction throws, since a zero or negative
         // denominator gives no finite terminal value.
         m_rlz1 = 1 + rlz;
         m_rlzw2 = rlz - w2;
         if( m_rlzw2 <= 0 )
            throw new InvalidOperationException( Central.Instance.Translator()["Uwert.RLZUnterW2"] );

         m_tvperiod = tvperiod;

         m_EquityBewertung = position.EquityBewertung;
         m_CorrectCEInvest = position.CorrectCEInvest;
         m_OhneNBV = position.OhneNBV;
         m_w2 = w2;
      }

      public virtual double GetValue( ActionParameter param )
      {
         // yp accumulates discounted results; d is (1 + rlz)^k after k periods.
         double yp = 0, d = 1;

         for( int i = 0; i < m_tvperiod; ++i )
         {
            d *= m_rlz1;

            // Once the abort stage is reached, results from that period on are dropped and the sum
            // so far is returned.
            if( param.alt.Abort.StageOfPeriod( i ) == m_aborted )
               return yp;

            yp += m_ergebnis[param.alt.simperiods[i]] / d;
         }

         if( param.alt.Abort.StageOfPeriod( m_tvperiod ) == m_aborted )
            return yp;

         double gwe = m_ergebnis[param.alt.simperiods[m_tvperiod]];
         // The reinvestment for growth w2 on the CE asset base is deducted from the terminal
         // result, scaled by the equity ratio when OhneNBV is set.
         if( m_CorrectCEInvest )
         {
            var reinvest = m_w2 * m_ce[param.alt.simperiods[m_tvperiod]];
            if( m_OhneNBV )
               gwe -= reinvest * m_ekq[param.alt.simperiods[m_tvperiod]];
            else
               gwe -= reinvest;
         }

         // The terminal value is discounted with the factor after tvperiod periods: rlz 0.08, w2
         // 0.02, results 10 and 10, then terminal 12 give 9.26 + 8.57 + 12 / 0.06 / 1.1664 ≈
         // 189.3.
         return yp + gwe / m_rlzw2 / d;
      }

      public virtual void Initialize( ActionParameter param )
      {
         m_ergebnis = param.SimTemplate.SafeAccessorOf<double>( m_position );
         m_ce = param.SimTemplate.SafeAccessorOf<double>( Positionen.betriebsnotwendigesVermoegenCE );
         m_ekq = param.SimTemplate.SafeAccessorOf<double>( Positionen.eigenkapitalquote );

         // Uses the stage named aborted when the abort manager defines it; otherwise the bankrupt
         // stage ends the summation.
         m_aborted = param.alt.Abort.Manager.HasStage( "aborted" ) ? StageID.aborted : StageID.bankrupt;
      }

      /// <summary>
      /// Claims the same three positions that Initialize resolves, including the two that only the
      /// CE correction reads.
      /// </summary>
      public void Claim( EffectedPositions ep )
      {
         ep.Add( m_position, op.claim );
         ep.Add( Positionen.betriebsnotwendigesVermoegenCE, op.claim );
         ep.Add( Positionen.eigenkapitalquote, op.claim );
      }

      public virtual IValueSource<double> Clone()
      {
         var xp = (KnownPosition<double>)m_position;
         const bool ohneFCF = false;
         var ohneNBV = m_OhneNBV;
         var eqbewertung = m_EquityBewertung;
         var corrinvest = m_CorrectCEInvest;

         // rlz is recovered as m_rlz1 - 1, and the new instance has no accessors until Initialize
         // is called on it.
         return new RisikoprofilZahlung( new Bemessungsgrundlage( xp, ohneFCF, ohneNBV, eqbewertung, corrinvest, false, false ), m_rlz1 - 1, m_w2, m_tvperiod );
      }

      string IValueSource<double>.Name
      {
         get { return Positionen.Risikoprofil; }
      }
   }

   /// <summary>
   /// Barwert der Zahlungen, gewichtet mit der unterschiedlichen
   /// Steuerbelastung für laufende Ausschüttungen und anteiligen Gewinn bzw.
   /// Verkaufserlös.
   /// Im Falle eines echten Verkaufs wird im Verkaufsjahr der Exitpreis angesetzt.
   /// </summary>
   public class RisikoprofilZahlungNachPslSteuer : RisikoprofilZahlung
   {
      private IPropertyAccessor<double> m_exitpreis;

      private readonly double m_pslsteuer1;
      private readonly double m_verkaufssteuer1;
      private readonly int m_sellinyear;

      public RisikoprofilZahlungNachPslSteuer( Bemessungsgrundlage position, double rlz, double w2,
         int tvperiod, double pslsteuer, double verkaufssteuer, int sellinyear )
         : base( position, rlz, w2, tvperiod )
      {
         // Stores after-tax shares: a tax of 0.25 is kept as 0.75 and multiplied into each running
         // result.
         m_pslsteuer1 = 1 - pslsteuer;

         // Periode des echten Verkaufs, -1 = kein echter Verkauf
         m_sellinyear = sellinyear;

         m_verkaufssteuer1 = 1 - verkaufssteuer;
      }

      public override double GetValue( ActionParameter param )
      {
         double yp = 0, d = 1;

         for( int i = 0; i < m_tvperiod; ++i )
         {
            // Here the abort check comes before d is advanced; the returned sum is the same,
            // because d is not used after returning.
            if( param.alt.Abort.StageOfPeriod( i ) == m_aborted )
               return yp;

            d *= m_rlz1;
            yp += m_ergebnis[param.alt.simperiods[i]] * m_pslsteuer1 / d;

            // In the sale period the exit price, taxed with the sale tax, is added and the sum
            // ends there, so no terminal value follows.
            if( i == m_sellinyear )
               return yp + m_exitpreis[param.alt.simperiods[i]] * m_verkaufssteuer1 / d;
         }

         // The terminal value carries the sale tax instead of the personal tax and has no CE
         // reinvestment deduction, e.g. 12 / 0.06 * 0.75 = 150 before discounting.
         if( param.alt.Abort.StageOfPeriod( m_tvperiod ) != m_aborted
            && m_rlzw2 > 0 )
            return yp + m_ergebnis[param.alt.simperiods[m_tvperiod]]
               / m_rlzw2 * m_verkaufssteuer1 / d;
         return yp;
      }

      public override void Initialize( ActionParameter param )
      {
         base.Initialize( param );
         m_exitpreis = param.SimTemplate.SafeAccessorOf<double>( Positionen.Exitpreis );
      }

      public override IValueSource<double> Clone()
      {
         var bg = new Bemessungsgrundlage( (KnownPosition<double>)m_position, false, m_OhneNBV, m_EquityBewertung, m_CorrectCEInvest, false, false );
         // The complements are turned back into tax rates, so the copy receives the same pslsteuer
         // and verkaufssteuer.
         return new RisikoprofilZahlungNachPslSteuer( bg, m_rlz1 - 1, m_w2, m_tvperiod, 1 - m_pslsteuer1, 1 - m_verkaufssteuer1, m_sellinyear );
      }
   }

   /// <summary>
   /// Barwert der Zahlungen, gewichtet mit der unterschiedlichen
   /// Steuerbelastung für laufende Ausschüttungen und anteiligen Gewinn bzw.
   /// Verkaufserlös.
   /// Der fiktive Endwert wird mit der Verkaufssteuer belastet.
   /// </summary>
   public class RisikoprofilZahlungNachPslSteuerFiktiv : RisikoprofilZahlung
   {
      private readonly double m_pslsteuer1;
      private readonly double m_verkaufssteuer1;

      public RisikoprofilZahlungNachPslSteuerFiktiv( Bemessungsgrundlage position,
         double rlz, double w2, int tvperiod, double pslsteuer, double verkaufssteuer )
         : base( position, rlz, w2, tvperiod )
      {
         m_pslsteuer1 = 1 - pslsteuer;
         m_verkaufssteuer1 = 1 - verkaufssteuer;
      }

      public override double GetValue( ActionParameter param )
      {
         double yp = 0, d = 1;

         for( int i = 0; i < m_tvperiod; ++i )
         {
            if( param.alt.Abort.StageOfPeriod( i ) == m_aborted )
               return yp;

            d *= m_rlz1;
            yp += m_ergebnis[param.alt.simperiods[i]] * m_pslsteuer1 / d;
         }

         // There is no sale period here, so when not aborted the fictitious terminal value is
         // always added, taxed with the sale tax.
         if( param.alt.Abort.StageOfPeriod( m_tvperiod ) != m_aborted
            && m_rlzw2 > 0 )
            return yp + m_ergebnis[param.alt.simperiods[m_tvperiod]]
               * m_verkaufssteuer1 / m_rlzw2 / d;
         return yp;
      }

      public override IValueSource<double> Clone()
      {
         var bg = new Bemessungsgrundlage( (KnownPosition<double>)m_position, false, m_OhneNBV, m_EquityBewertung, m_CorrectCEInvest, false, false );
         return new RisikoprofilZahlungNachPslSteuerFiktiv( bg, m_rlz1 - 1, m_w2, m_tvperiod, 1 - m_pslsteuer1, 1 - m_verkaufssteuer1 );
      }
   }
}
