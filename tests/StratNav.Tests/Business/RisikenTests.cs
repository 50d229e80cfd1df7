/*
 * Covers the risk inventory and the data around it. Inventory operations checked are insertion,
 * moving, copy and paste, catalogue check and bulk import. Further tests cover relevance
 * classification, risk matrix values and filters, the micro simulation, the cockpit report,
 * insurance application and bundling. NeuesRisiko fills only the loss scenario at index 2, so most
 * tests trace one probability and one fixed loss. Dokument builds a document with an inventory and
 * an insurance list. Risikoaggregation runs a 4000-run simulation with a fixed seed and returns
 * the mean loss. The constructor registers the fix distribution in the central registry, which all
 * tests share.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using norlebex.Risiken;
using norlebex.Risiken.data;
using teldarel.data;
using Xunit;

namespace StratNav.Tests
{
    /// <summary>037 norlebex.Risiken: the risk inventory, copy and paste, relevance and matrix values.</summary>
    public class RisikenTests
    {
        /// <summary>
        /// Runs before every test. The GetSafe check keeps the shared registry from getting a
        /// second fix distribution.
        /// </summary>
        public RisikenTests()
        {
            // The loss amounts are fixed values; the program registers the fix distribution at start.
            var reg = (Evdavik.Distribution.Distributions)Evdavik.Central.Instance.Get(Evdavik.Distribution.Sole.Distributions);
            if (reg.GetSafe("fix") == null) reg.Register(new Evdavik.Distribution.Fix());
        }

        /// <summary>
        /// Fills only scenario 2 with a yearly frequency and a fixed loss. Scenario 0 stays as
        /// created unless a test sets it.
        /// </summary>
        static Risiko NeuesRisiko(string titel, string cat, int relevanz, double wkt, double schaden)
        {
            var r = new Risiko { titel = titel, cat = cat, Relevanz = new relevanz(relevanz) };
            r.schaeden[2].beschreibung = "Worst case";
            r.schaeden[2].haeufigkeit = wkt;
            r.schaeden[2].Damage.FixedValue = schaden;
            return r;
        }

        [Fact]
        public void RisksAreEnteredInTheInventory()
        {
            var ri = new Risikoinventar();
            var inserted = new List<string>();
            // Records titles in the order the inventory reports insertions.
            ri.RiskInsert += (r, before) => inserted.Add(r.titel);

            var a = NeuesRisiko("Ausfall Lieferant", "MARKT", 3, 0.1, 500000);
            a.praeventiv.Add(new PraeventiveMassnahme { bezeichnung = "Zweitlieferant", Art = 2, Status = 1 });
            a.histories = new System.ComponentModel.BindingList<RisikoHistorie> { new RisikoHistorie { Comment = "erfasst" } };
            // add takes the risk by ref, and the inventory gives each added risk its own id, as
            // the NotEqual below checks.
            ri.add(ref a);
            // Category in lower case. RiskByKategorie("Markt") is expected to find both this risk
            // and the MARKT one, so the lookup ignores case.
            var b = new Risiko { titel = "Reputationsschaden", cat = "markt" };
            ri.add(ref b);

            Assert.Equal(new[] { "Ausfall Lieferant", "Reputationsschaden" }, inserted);
            Assert.NotEqual(a.id, b.id);
            Assert.Equal(2, ri.RiskByKategorie("Markt").Count());
            // Only the risk with a loss scenario takes part in the simulation.
            Assert.Same(a, ri.RiskMitSchaden().Single());
            // HandhabungsText is expected to hold the measure's bezeichnung.
            Assert.Equal("Zweitlieferant", ri.RiskByID(a.id).HandhabungsText());
            // The text for Art 2 is compared with vermindern without regard to case.
            Assert.Equal("vermindern".ToUpper(), ri.RiskByID(a.id).praeventiv[0].arttext().ToUpper());
        }

        [Fact]
        public void MovingARiskReportsTheSourceAsDeleted()
        {
            var ri = new Risikoinventar();
            var a = new Risiko { titel = "A" }; ri.add(ref a);
            var b = new Risiko { titel = "B" }; ri.add(ref b);
            bool deleted = false;
            // Moves b in front of a. Setting deleted tells the caller that b's old place was
            // removed.
            ri.InsertBefore(b, a, ref deleted);
            Assert.True(deleted);
            Assert.Equal(new[] { "B", "A" }, ri.Risiken.Select(r => r.titel));
        }

        [Fact]
        public void CopiedRiskIsPastedAsAnIndependentRisk()
        {
            var ri = new Risikoinventar();
            var a = NeuesRisiko("Brand", "BETRIEB", 4, 0.02, 2000000);
            a.praeventiv.Add(new PraeventiveMassnahme { bezeichnung = "Sprinkler" });
            ri.add(ref a);

            // Copy puts the XML text on the clipboard ("rn.data.xml"); paste rebuilds the risk from it.
            string xml = new moveablerisk(a).text;
            // Serialises a to text and rebuilds a new risk from that text, as copy and paste do.
            var pasted = new moveablerisk(xml).risk;
            bool deleted = false;
            // A null target appends the risk at the end. deleted stays false because the pasted
            // risk had no place in the inventory.
            ri.InsertBefore(pasted, null, ref deleted);

            Assert.False(deleted);
            Assert.Equal(2, ri.Risiken.Length);
            // The pasted risk gets a new id even though the copy carried a's.
            Assert.NotEqual(a.id, pasted.id);
            Assert.Equal("Brand", pasted.titel);
            Assert.Equal(4, pasted.Relevanz.Value);
            Assert.Equal(2000000, pasted.schaeden[2].Damage.FixedValue);
            Assert.Equal("Sprinkler", pasted.praeventiv.Single().bezeichnung);
            pasted.titel = "Brand Lager";
            // Renaming the pasted risk leaves a unchanged, so the paste is a separate object and
            // not a reference to a.
            Assert.Equal("Brand", a.titel);
        }

        [Fact]
        public void LossesAreClassifiedByTheRelevanceScale()
        {
            // With a base of 10,000,000 the limits are 100,000, 500,000, 1,000,000, 2,000,000 and
            // 5,000,000. The relevance is 1 plus the number of limits a loss exceeds: 50,000
            // exceeds none (1), 800,000 exceeds two (3) and 3,000,000 exceeds four (5).
            var rel = new RisikoRelevanz { basis = "Umsatz", wert = 10000000 };
            var service = new RisikoRelevanzService(null, rel, new RisikoRelevanzSkala(rel), false);
            // Limits are 1%, 5%, 10%, 20% and 50% of the base value.
            Assert.Equal(1, service.WertBerechnetToRelevanz(50000).Value);
            Assert.Equal(3, service.WertBerechnetToRelevanz(800000).Value);
            Assert.Equal(5, service.WertBerechnetToRelevanz(3000000).Value);
            // The service is expected to report OKManual after these lookups.
            Assert.Equal(IRisikoRelevanz.ErrorCode.OKManual, service.Error);
        }

        [Fact]
        public void RiskMatrixPointIsExpectedLossAndHighLoss()
        {
            var r = NeuesRisiko("Forderungsausfall", "FIN", 3, 0.25, 400000);
            r.schaeden[0].haeufigkeit = 0.5;
            r.schaeden[0].Damage.FixedValue = 10000;
            // ew sums frequency times loss over the scenarios: 100,000 + 5,000 = 105,000. hsw is
            // the large loss at the 0.95 level.
            var p = new RisikoLegende(1, r, null, 0.95);
            Assert.Equal(0.25 * 400000 + 0.5 * 10000, p.ew, 6);
            Assert.Equal(400000, p.hsw, 6);
        }

        [Fact]
        public void AssessmentSimulatesExpectedAndHighLoss()
        {
            // One scenario: once in ten years a loss of 1,000,000.
            var r = NeuesRisiko("Produkthaftung", "RECHT", 4, 0.1, 1000000);
            var ms = new MikroSimulation(Evdavik.Central.Instance) { HSWNiveau = 0.95 };
            // The exact mean would be 0.1 × 1,000,000 = 100,000. The range allows for sampling
            // spread.
            var x = ms.EW_HSW(r);
            Assert.InRange(x.EW, 90000, 110000);
            // The loss happens in 10 % of the years, more than the 5 % tail above the 0.95 level,
            // so the quantile is the full loss. The 80 % level leaves a 20 % tail, which is larger
            // than the 10 % chance, so it reads 0.
            Assert.Equal(1000000, x.HSW);
            // At the 80% level the loss has not yet occurred.
            Assert.Equal(0, new MikroSimulation(Evdavik.Central.Instance) { HSWNiveau = 0.8 }.EW_HSW(r).HSW);
        }

        [Fact]
        public void InsurancesGetIdsAndCoverTheirRisks()
        {
            var vs = new Versicherungen();
            var v1 = new Versicherung { police = "Feuer", kategorie = 1 };
            var v2 = new Versicherung { police = "Haftpflicht", kategorie = 2 };
            // Add numbers the insurances 1 and 2 in the order they are added.
            vs.Add(v1); vs.Add(v2);
            Assert.Equal(new[] { 1, 2 }, vs.Select(v => v.vid));
            // kategorie(2) filters by the insurance's kategorie field.
            Assert.Same(v2, vs.kategorie(2).Single());

            var r = new Risiko();
            // The measure refers to the insurance by its vid. Here that is 2, which Add gave to
            // v2.
            r.praeventiv.Add(new PraeventiveMassnahme { Art = Massnahme.ArtVersicherung, versicherung = 2 });
            Assert.True(r.HasVersicherung(v2));
            Assert.False(r.HasVersicherung(v1));
        }

        /// <summary>
        /// Builds a document with only the risk extension, an inventory of the given risks and an
        /// empty insurance list.
        /// </summary>
        static Evdavik.Documents.IDocument Dokument(params Risiko[] risiken)
        {
            var t = new Evdavik.Documents.DocTemplate();
            t.RegisterExtension(new RisikoExtension());
            var doc = new Evdavik.Documents.XMLBasedDocument(t);
            var ri = new Risikoinventar();
            // Each risk is copied into a local because add needs a ref variable and a foreach
            // variable cannot be passed by ref.
            foreach (var r in risiken) { var x = r; ri.add(ref x); }
            doc[RI.Risikoinventar] = ri;
            doc[RI.Versicherungen] = new Versicherungen();
            return doc;
        }

        [Fact]
        public void AssessmentPageShowsExpectedLossHighLossAndRelevance()
        {
            var r = NeuesRisiko("Brand", "BETRIEB", 5, 0.1, 1500000);
            var rel = new RisikoRelevanz { basis = "Umsatz", wert = 10000000 };
            var page = new norlebex.Risiken.Forms.RisikoBewertung();
            // The label is read only after SetRisiko has filled the page.
            page.SetRisiko(r, null, new RisikoRelevanzService(null, rel, new RisikoRelevanzSkala(rel), false), false);
            // 1,500,000 is 15% of the base: relevance 4.
            var info = page.Controls.OfType<System.Windows.Forms.Label>().Single().Text;
            // 150,000 is the expected loss of 0.1 × 1,500,000. Both numbers are formatted with N0
            // in the current culture, as the page is expected to show them.
            Assert.Contains(150000.ToString("N0"), info);
            Assert.Contains(1500000.ToString("N0"), info);
            Assert.EndsWith("Relevanz 4", info);
        }

        [Fact]
        public void RiskCheckTakesACatalogueRiskIntoTheInventory()
        {
            // One category with two fields, each holding one catalogue risk.
            var katalog = new Risikokategorien
            {
                katalog = new[] { new Risikokategorie { sign = "BETRIEB", bezeichnung = "Betrieb", risikofelder = new[] {
                    new Risikofeld { id = "F1", bezeichnung = "Anlagen", katalog = new[] { new Katalogrisiko { catnr = "B.1", titel_ = "Maschinenausfall" } } },
                    new Risikofeld { id = "F2", bezeichnung = "Personal", katalog = new[] { new Katalogrisiko { catnr = "B.2", titel_ = "Kündigung" } } } } } }
            };
            var ri = new Risikoinventar();
            var check = new Risikocheck { Risikoinventar = ri };
            // The filter is set before Fill, so only field F1's risk is listed.
            check.Filter.Add("F1");
            check.Fill(katalog);
            var list = check.Controls.OfType<System.Windows.Forms.CheckedListBox>().Single();
            Assert.Single(list.Items);
            // Ticking the item is enough to put the risk into the inventory; no further call
            // follows.
            list.SetItemChecked(0, true);
            var risk = ri.Risiken.Single();
            Assert.Equal("Maschinenausfall", risk.titel);
            Assert.Equal("B.1", risk.catnr);
            // The catalogue number and the field are expected to be carried over into the new
            // risk.
            Assert.Equal("F1", risk.feld);
        }

        [Fact]
        public void CockpitReportListsTheRelevantRisksWithTheirInsuranceState()
        {
            var a = NeuesRisiko("Brand", "BETRIEB", 5, 0.1, 1000000);
            var b = NeuesRisiko("Kurs", "MARKT", 2, 0.5, 1000);
            var doc = Dokument(a, b);
            var v = new Versicherung { police = "Feuer", Soll = VersicherungSoll.versichern, Ist = VersicherungIst.InPlanung };
            // The insurance is added first so that Add gives it the vid that the measure below
            // refers to.
            doc.Get(RI.Versicherungen).Add(v);
            a.praeventiv.Add(new PraeventiveMassnahme { Art = Massnahme.ArtVersicherung, versicherung = v.vid });

            // The overall rating shows only risks of relevance 4 and 5 (034 Gesamtrating).
            var report = new RenderRisikoBericht { Filter = x => x.risk.Relevanz.Value > 3 };
            report.SetData(new Evdavik.Aggr.RDoc(doc), new Evdavik.Commands.UserSettings { checkedcolumns = new[] { "Titel", "EW", "Versicherung.SollIstVergleich" } });
            var row = report.Rows.Single();
            Assert.Same(a, row.risk);
            var cols = report.Columns.ToArray();
            Assert.Equal(new[] { "Titel", "EW", "Versicherung.SollIstVergleich" }, cols.Select(c => c.name));
            var arg = new RisikoCellArg(report, null, doc);
            Assert.Equal("Brand", cols[0].GetText(arg, row));
            // EW of a is 0.1 × 1,000,000 = 100,000, formatted with N0.
            Assert.Equal(100000.ToString("N0"), cols[1].GetText(arg, row));
            // Vergleich is a static mapping from target and actual state. Insure with only planned
            // cover gives a current gap, and carry the risk yourself with existing cover gives
            // over-insurance.
            Assert.Equal(VersicherungSollIstVergleich.AktuelleDeckungslücke, RenderRisikoBericht.Vergleich(v.Soll, v.Ist));
            Assert.Equal(VersicherungSollIstVergleich.Überversicherung, RenderRisikoBericht.Vergleich(VersicherungSoll.selbsttragen, VersicherungIst.vorhanden));
        }

        [Fact]
        public void RiskMatrixFilterOffersTheFieldsOfTheChosenCategory()
        {
            var kat = new Risikokategorie { sign = "MARKT", bezeichnung = "Markt" };
            var a = new RisikoLegende { nr = 1, risk = new Risiko { titel = "A", feld = "Absatz", owner = "Meier" }, kategorie = kat };
            var b = new RisikoLegende { nr = 2, risk = new Risiko { titel = "B", feld = "Zins", owner = "Huber" }, kategorie = new Risikokategorie { bezeichnung = "Finanzen" } };
            // The view model is built from two legend entries in different categories, with an
            // empty category list.
            var vm = new norlebex.Risiken.RisikoMatrix.RisikoMatrixFilterViewModel(new[] { a, b }, new Risikokategorien());

            // Before any choice, the fields of all categories are offered.
            Assert.Equal(new[] { "Absatz", "Zins" }, vm.Felder.Where(f => !f.IsAll).Select(f => f.Label));
            // Choosing one category (the "all" entry is cleared by it) leaves only its fields.
            vm.Deselect(vm.Kategorien[0]);
            vm.Select(vm.Kategorien.Single(k => k.Label == "Markt"));
            Assert.Equal(new[] { "Markt" }, vm.SelectedKategorien.Select(k => k.Label));
            Assert.Equal(new[] { "Absatz" }, vm.Felder.Where(f => !f.IsAll).Select(f => f.Label));
            // Owners are offered sorted after (alle). The list still contains the owner from the
            // other category, so it does not follow the category choice.
            Assert.Equal(new[] { "(alle)", "Huber", "Meier" }, vm.Beauftragte.Values.Select(m => m.Label));
        }

        [Fact]
        public void RiskMatrixFilterMatchesTheRelevance()
        {
            var kat = new Risikokategorie { bezeichnung = "Markt" };
            var a = new RisikoLegende { nr = 1, risk = new Risiko { titel = "A", Relevanz = new relevanz(4), bewertung = "Schulz" }, kategorie = kat };
            var b = new RisikoLegende { nr = 2, risk = new Risiko { titel = "B", Relevanz = new relevanz(2), bewertung = "Schulz" }, kategorie = kat };
            var vm = new norlebex.Risiken.RisikoMatrix.RisikoMatrixFilterViewModel(new[] { a, b }, new Risikokategorien());
            // Relevances are offered sorted after (alle). The monitoring list is built from
            // bewertung, and two equal values give one entry.
            Assert.Equal(new[] { "(alle)", "2", "4" }, vm.Relevanzen.Values.Select(x => x.Label));
            Assert.Equal(new[] { "(alle)", "Schulz" }, vm.Überwachung.Values.Select(x => x.Label));

            // The user ticks relevance 4 only: the risk of relevance 2 drops out.
            vm.Relevanzen.Deselect(vm.Relevanzen.Values[0]);
            vm.Relevanzen.Select(vm.Relevanzen.Values.Single(x => x.Label == "4"));
            // RisikoMatrixFilter is looked up by name through reflection. Filter is invoked with a
            // null target, so it is a static method taking the entry and the view model.
            var filter = typeof(norlebex.Risiken.RisikoMatrix.RisikoMatrixFilterViewModel).Assembly.GetType("norlebex.Risiken.RisikoMatrix.RisikoMatrixFilter").GetMethod("Filter");
            Assert.True((bool)filter.Invoke(null, new object[] { a, vm }));
            Assert.False((bool)filter.Invoke(null, new object[] { b, vm }));
        }

        [Fact]
        public void ScenariosOfARiskBecomeSimulationRisks()
        {
            var r = NeuesRisiko("Brand", "BETRIEB", 5, 0.1, 1000000);
            r.id = "7";
            r.schaeden[0].haeufigkeit = 0.5;
            r.schaeden[0].Damage.FixedValue = 1000;
            var conv = new RiskConverterMitWirkung(Evdavik.Central.Instance);
            // Scenarios 0 and 2 both carry a loss, so the conversion gives two simulation risks.
            Assert.Equal(2, conv.Convert(r).Length);
            // Only the largest scenario counts: one dependent simulation risk.
            r.Handling = Risiko.SzenarioHandling.MaximumOnly;
            // MaximumOnly keeps just the largest scenario.
            Assert.Single(conv.Convert(r));
        }

        [Fact]
        public void InsurancePaysAboveTheDeductibleUpToTheYearlyLimit()
        {
            // The assertions read the amounts as cover 500,000, deductible 100,000 and yearly
            // limit 600,000. Apply returns the loss left after the insurance. For 1,000,000 the
            // insurance pays 500,000. For 400,000 it can pay only the 100,000 left of the limit,
            // which leaves 300,000.
            var multi = new teldarel.func.MultiRiskVersicherung(1, 500000, 100000, 600000);
            var apply = InsuranceApplicator.Create(new teldarel.func.Versicherung[] { multi });
            Assert.Equal(500000, apply.Apply(1000000));   // pays the cover of 500000
            Assert.Equal(300000, apply.Apply(400000));    // the yearly limit leaves 100000
            // Reset restores the yearly limit before the next loss.
            multi.Reset();
            Assert.Equal(100000, apply.Apply(100000));    // within the deductible
        }

        /// <summary>
        /// Requests deviation and quantiles on Risikoposition. Risikoaggregation reads only its
        /// mean.
        /// </summary>
        class RisikoModel : Evdavik.Aggr.SimulationFrame
        {
            public override bool CreateResults(Evdavik.Sim.SimulationContext context, Evdavik.Sim.AlternativePeriod ini)
            {
                ini.ResultInitializer.AddResult(new Evdavik.Sim.ResultRequest(Risikoinventar.Risikoposition, ini) { Field = { Results = Evdavik.DropZone.ResultType.StdAbw | Evdavik.DropZone.ResultType.Quantile } });
                return true;
            }
        }

        /// <summary>The risk catalogue part of RisikoSimulatorComponent: the risks' losses booked on their positions.</summary>
        class KatalogComponent : Evdavik.Sim.SimComponent
        {
            /// <summary>
            /// The catalogue effect is built outside the component because its type depends on
            /// whether insurances are given.
            /// </summary>
            readonly EffectRisikokatalog m_katalog;
            public KatalogComponent(EffectRisikokatalog katalog) { m_katalog = katalog; }
            public override void CreateComponent(Evdavik.Sim.SimSetup setup) { }
            /// <summary>
            /// Adds the catalogue effect before EffectAdd, then the uncompiled results.
            /// </summary>
            public override void CreateEffects(Evdavik.Sim.SimSetup setup, Evdavik.Sim.AlternativePeriod ini)
            {
                ini.AddEffect(m_katalog);
                ini.AddEffect(new Evdavik.Sim.EffectAdd());
                ini.AddResult(new Evdavik.Sim.AllResultsUncompiled(ini.Competence));
            }
        }

        /// <summary>
        /// Converts the risk and builds a warehouse from the converted risks. It then runs 4000
        /// runs of one period and returns the mean booked on Risikoposition. A null insurance list
        /// selects the plain catalogue effect.
        /// </summary>
        static double Risikoaggregation(Risiko risiko, Versicherungen versicherungen)
        {
            // Setting a fixed seed on the central randomizer makes the mean repeatable, so the
            // ranges below hold from run to run.
            Evdavik.Central.Instance.Get(Evdavik.Destiny.Randomizer.Key).Seed = "4711";
            var t = new Evdavik.Properties.PropertyTemplate<Evdavik.Properties.PropertyProvider>("Plan");
            t.AddValues(new Evdavik.Properties.PropertyValueTemplate[] { new Evdavik.Properties.PropertyDataTemplate<double>(Risikoinventar.Risikoposition) });
            t.Initialize();
            var plan = t.CreateProvider(true);

            var conv = new RiskConverterMitWirkung(Evdavik.Central.Instance);
            var rvv = new RisikenVorVersicherung(new[] { risiko }, conv);
            var warehouse = new RiskWarehouse(rvv.ConvertedRisiken(), conv);
            var setup = new Evdavik.Sim.SimSetup(4000, 1, Evdavik.DropZone.SimOptions.none, new Evdavik.DropZone.RequestedNiveaus(new[] { 0.95 }), new RisikoModel());
            setup.SetTemplate(t, t);
            setup.PrevPeriods = new[] { plan };
            setup.AddAlternative(1, new[] { plan });
            var katalog = versicherungen == null ? new EffectRisikokatalog(warehouse, setup.MaxPeriods)
                : new EffectRisikokatalogVersicherungen(warehouse, setup.MaxPeriods, new RisikenNachVersicherungen(rvv, versicherungen, 0, null), -1);
            setup.AddComponent(new KatalogComponent(katalog) { name = "RisikoSimulator" });
            setup.CreateComponents();
            var sim = new Evdavik.Aggr.SimBase2(setup) { Problems = new Evdavik.DropZone.Problems() };
            sim.Start();
            sim.run();
            return sim.Ergebnisse.Result[Risikoinventar.Risikoposition].mw;
        }

        [Fact]
        public void SimulationAggregatesTheLossesOfTheRiskCatalogue()
        {
            // Once in ten years a loss of 1,000,000: 100,000 a year on average.
            var r = NeuesRisiko("Brand", "BETRIEB", 5, 0.1, 1000000);
            r.id = "7";
            // The range is 100,000 ± 15 %.
            Assert.InRange(Risikoaggregation(r, null), 85000, 115000);

            // Insured with a deductible of 100,000 and a cover of 500,000: 500,000 of each loss remain.
            var vs = new Versicherungen();
            var v = new Versicherung { police = "Feuer", DeckungssummeSng = 500000, SelbstbehaltSng = 100000 };
            vs.Add(v);
            r.praeventiv.Add(new PraeventiveMassnahme { Art = Massnahme.ArtVersicherung, versicherung = v.vid });
            // Each 1,000,000 loss is paid above 100,000 up to 500,000, which leaves 500,000. 0.1 ×
            // 500,000 = 50,000, and the range is again ± 15 %.
            Assert.InRange(Risikoaggregation(r, vs), 42500, 57500);
        }

        [Fact]
        public void InsuranceMixesLeaveOutEmptyAndRepeatedBundles()
        {
            // An empty document, used only for its insurance list.
            var doc = Dokument();
            var vs = doc.Get(RI.Versicherungen);
            // Bit i of mix puts the policy into bundle i. Kredit's 0b1000 puts it only into bundle
            // 3.
            vs.Add(new Versicherung { police = "Feuer", mix = 0b011 });
            vs.Add(new Versicherung { police = "Haftpflicht", mix = 0b010 });
            vs.Add(new Versicherung { police = "Kredit", mix = 0b1000 });
            var dup = new System.Text.StringBuilder();
            // mix 0 {Feuer}, mix 1 {Feuer, Haftpflicht}, mix 2 empty, mix 3 {Kredit}
            var b = new norlebex.Risiken.Versicherung.VersicherungsBuendelManager().NichtLeereNichtDoppelteBuendel(doc, 4, dup);
            // Of the four requested bundles the empty bundle 2 is dropped, leaving three. b[1]
            // still refers to the second bundle, since the dropped one comes after it. The text
            // written to dup names the dropped bundle.
            Assert.Equal(3, b.MixCount);
            Assert.Equal(new[] { "Feuer", "Haftpflicht" }, b[1].Instrumente.Cast<Versicherung>().Select(v => v.police));
            Assert.Contains("Bündel 2 ", dup.ToString());
        }

        [Fact]
        public void BulkImportGivesNewIdsAndDropsTheCatalogueLink()
        {
            var ri = new Risikoinventar();
            var own = NeuesRisiko("Brand", "BETRIEB", 3, 0.1, 1000);
            ri.add(ref own);
            // Counts bulk events to show that one AddBulk raises a single event for the whole
            // batch.
            int bulk = 0;
            ri.RiskBulkOperation += () => bulk++;
            var imported = new[] { NeuesRisiko("Brand [X]", "BETRIEB", 3, 0.1, 1000), NeuesRisiko("Streik [X]", "PERSONAL", 2, 0.2, 500) };
            // The import is given the id of the risk already in the inventory and a catalogue
            // number.
            imported[0].id = own.id;
            imported[0].catnr = "B1";
            // ClearKatalog runs before AddBulk, so the catalogue number set above is gone when the
            // risk arrives.
            foreach (var r in imported) r.ClearKatalog();
            ri.AddBulk(imported);
            Assert.Equal(1, bulk);
            // Three distinct ids: AddBulk does not keep the duplicate id of imported[0].
            Assert.Equal(3, ri.Risiken.Select(r => r.id).Distinct().Count());
            Assert.Null(ri.Risiken[1].catnr);
        }
    }
}
