/*
 * Registers a Windpark document member under the key that the cost options page reads. It creates
 * that member with default cost, efficiency, scenario and cluster entries. On load, it adds three
 * boolean property templates to the shared "Sim" template set.
 */
using System;
using Evdavik.Properties;
using Evdavik.BaseData;
using Evdavik.Infrastructure.Attributes;
using norlebex.Wind;

namespace norlebex.Investition {
    [ExtensionAttribute("Investition", "Investition")]
    public class WindExtension : Extension {
        public WindExtension() {
            m_DisplayName = "Investition";

            // AutoCreate is set on this spec, and the key must stay equal to the one
            // KostenPageDefinition reads.
            base.AddSpecification(new MemberSpecification("NORLEBEX.Investition", typeof(Windpark), "Investition") { AutoCreate = true });
        }

        public override void OnLoad()
        {
            base.OnLoad();
            // The templates go into the central default modifier set, so they are added to that
            // shared instance.
            OnTemplateInitialize(Evdavik.Central.Instance.Get(TemplateModifierSet.DefaultInstance));
        }

        public override object CreateDataObject(IWritableDocument doc, IDocumentMemberSpecification m) {
            Windpark wp = new Windpark();

            /*Tab-Kostenstruktur Investition hinzufügen*/
            wp.kostenstruktur.Add(new KostenDef { id = "material", label = "Materialaufwand", RF = "Wind", scope = Scope.cluster});
            // All cost entries use cluster scope with distinct ids; reinigung carries an empty RF
            // string.
            wp.kostenstruktur.Add(new KostenDef { id = "wartung", label = "Wartung", RF = "Inflation", scope = Scope.cluster});
            wp.kostenstruktur.Add(new KostenDef { id = "reinigung", label = "Reinigung", RF = string.Empty, scope = Scope.cluster});

            wp.wirkungsgradstruktur.Add(new WirkungsgradDef { id = "hochlauf", label = "Anlaufleistung" , scope = Scope.cluster, DefaultValidFrom = 0, DefaultValidTo = 0});

            /*Ein Szenario und ein Teilprojekt anlegen*/
            wp.Szenarien.Add(new Szenario() { wkt = 1.0, name = "Szenario 1"});
            // The cluster goes into the scenario at index 0. Its commissioning date is computed at
            // creation time, three years after today, with a 30-year operating period.
            wp.Szenarien[0].cluster.Add(new Cluster() { 
                Inbetriebnahme = System.DateTime.Today.AddYears(3),
                Betriebsdauer = 30, 
                name = "Teilprojekt 1"});
            return wp;
        }

        protected void OnTemplateInitialize(ITemplateModifierSet tms) {
            tms.Add("Sim",
                new TemplateAdd(()=>new PropertyDataTemplate<bool>("IZ1")), 
                new TemplateAdd(()=>new PropertyDataTemplate<bool>("IZ2")),
                new TemplateAdd(()=>new PropertyDataTemplate<bool>("IZ3")));
        }
    }
}
