/*
 * Sets up interest normalizing for each alternative and period. CreateComponent builds one
 * DispoZinsaufwand per period ahead of time. CreateEffects then adds two Normalizer effects that
 * share that interest expense, the liquid-funds interest income and the negative bank-liabilities
 * handling, with the second one at rank 750. The table zinsaufwandlist therefore has to be filled
 * before CreateEffects is called.
 */
namespace norlebex.Immo.Simulation
{
  using norlebex.KreditSpiegel;
  using norlebex.Risikofaktor;
  using Evdavik.Aggr;
  using Evdavik.BaseData;
  using Evdavik.Sim;

  public class ImmoNormalizerComponent : SimComponent
  {
    protected NormalizerComponent[][] zinsaufwandlist;



    public override void CreateComponent(SimSetup setup)
    {
      ZinsaufwandMitSchwankung.OnCreateComponent(setup);

      var doc = setup.Context.Get<KreditDoc>(KS.KreditDoc);
      // There is one row per alternative and one cell per period; for example, alternative 1,
      // period 2 is read as zinsaufwandlist[1][2] in CreateEffects.
      zinsaufwandlist = new NormalizerComponent[setup.MaxAlternatives][];

      ImmoDoc idoc = (ImmoDoc)doc.doc["NORLEBEX.IMMO"];
      var param = new ZinsParam(doc.faktoreninventar, doc.Planungen, idoc.SimulationYears);
      var ftx = setup.Context.Get<IThreadedFaktoreninventar>(RF.TFI);

      for (int z = 0; z < setup.MaxAlternatives; z++)
      {
        Kreditinventar ki;
        // Alternative 0 uses the KreditDoc's own inventory; every other alternative uses the
        // Kreditinventar stored in the document under its own key.
        if (z == 0)
          ki = doc.kreditinventar;
        else
          ki = (Kreditinventar)doc.doc["RatNav.Kreditspiegel"];

        zinsaufwandlist[z] = new NormalizerComponent[setup.Alternative[z].PeriodCount];
        // Period i takes the end of balance interval i as its reference date.
        for (int i = 0; i < setup.Alternative[z].PeriodCount; i++)
          zinsaufwandlist[z][i] = new DispoZinsaufwand(param, ki, param.Bilanzintervalle[i].ende, doc.Dispoparameter, ftx, new ImmoJARelation() { zinsaufwand = "zinsaufwendungenDispo", liquideMittelAusgleich = "liquideMittel", verbindlichkeitenAusgleich = "verbindlichkeitenBanken" }, false, new DispoSplitterSimple());
      }
    }

    public override void CreateEffects(SimSetup setup, AlternativePeriod ini)
    {
      var ftx = setup.Context.Get<IThreadedFaktoreninventar>(RF.TFI);

      var orign = new Normalizer();
      orign.ComputeZinsaufwand = this.zinsaufwandlist[ini.Alternative][ini.Period];
      orign.Thesaurierung = null;


      var d = new LiMiZinsertragJARelation() { zinsertrag = "zinsertraegeLiMi", zinssatz = "EUR12M", Limi = "liquideMittel" };
      // A configured LiMiZinsertrag relation replaces the default one.
      if (RFSetup.Configuration.LiMiZinsertrag != null)
        d = RFSetup.Configuration.LiMiZinsertrag;
      orign.ComputeZinsertrag = new LiMiZinsertrag(ftx, d);
      orign.NegativeBankverbindlichkeiten = new GeneralNegativeBankverbindlichkeiten(new NegativeBVJARelation());

      ini.AddEffect(orign);


      var overwt = new Normalizer();
      overwt.ComputeZinsaufwand = orign.ComputeZinsaufwand;
      overwt.Thesaurierung = null;
      overwt.ComputeZinsertrag = orign.ComputeZinsertrag;
      overwt.NegativeBankverbindlichkeiten = orign.NegativeBankverbindlichkeiten;
      overwt.Rank = 750;

      ini.AddEffect(overwt);
    }
  }
}
