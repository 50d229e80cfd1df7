/*
 * Plugs Dravonix into the host. It registers the extension and its catalogue config file, makes
 * every document carry a DravonixData member, and on load installs template modifiers and binds
 * the import command. One modifier replaces the simulated reputation index with
 * ReputationsFunction on templates that contain "RWReputation", and the catalogue's formulas are
 * added to the "Sim" template. ReputationsFunction reads omega from the current document, which
 * OnCurrentDocumentChange keeps in a static field.
 */
using System;
using System.Linq;

using Evdavik;
using Evdavik.Aggr;
using Evdavik.BaseData;
using Evdavik.Infrastructure;
using Evdavik.Commands;
using Evdavik.Infrastructure.Attributes;
using Evdavik.ExcImport;
using Evdavik.Fluctuation;
using System.Windows.Forms;
using Evdavik.Compiler;
using Evdavik.Sim;
using Evdavik.Properties;
using Evdavik.Framework;
using Evdavik.Algebra;
using teldarel.MJPlanung;
using norlebex.Risiken;
using norlebex.Risikofaktor;
// using Destiny;
// using Destiny.IO;
using teldarel.data;
using norlebex.Assets;
using NavBase;

namespace Dravonix
{
    [Extension("Dravonix", "Dravonix")]
    [ConfigFile("Dravonix.Ressorts", "Orient-Ressort-Files", typeof(TalneTroKatalog)),]
    public class DravonixExtension : Extension
	{
        /// <summary>
        /// The catalogue named in the ConfigFile attribute is looked up under this key; the Katalog
        /// property uses it.
        /// </summary>
        static readonly Key<Cat, TalneTroKatalog> mykatalog = new Key<Cat, TalneTroKatalog>("Dravonix.Ressorts");

        private DravonixCommands m_commands;

        internal static IDocument m_doc;

        public DravonixExtension()
		{
			m_DisplayName = "Dravonix"; 
			// AutoCreate ensures every document has an DravonixData member under "NORLEBEX.DravonixData".
			// ReputationsFunction and the frame read it without checking.
			AddSpecification(new MemberSpecification("NORLEBEX.DravonixData", typeof(DravonixData), "DravonixData") { AutoCreate = true } );
		}

        public override void OnLoad()
        {
            base.OnLoad();
            // This runs before the command binding, so a missing catalogue makes
            // OnTemplateInitialize throw and the import handler is never bound.
            OnTemplateInitialize(Central.Instance.Get(Evdavik.Properties.TemplateModifierSet.DefaultInstance));

            m_commands = new DravonixCommands();
            // Binds the existing "DravonixImport" command to the import handler.
            Central.Instance.Get(Program.CommandsKey)["DravonixImport"].Handler = m_commands.CmdStartImport_Click;

        }

        public override void OnCurrentDocumentChange(IDocument doc)
        {
            base.OnCurrentDocumentChange(doc);
            // Kept static so that ReputationsFunction, which gets only a provider, can reach the
            // current document's DravonixData.
            m_doc = doc;
        }

        protected void OnTemplateInitialize(ITemplateModifierSet tms)
        {
            // The filter accepts every template; the modifier itself checks for "RWReputation" and
            // leaves other templates unchanged.
            tms.Add(filter => true, new GenericTemplateModifier(template =>
            {
                if (((ProviderTemplate)template).GetTemplate("RWReputation") != null)
                {
                    teldarel.MJPlanung.JAConfig cfg = teldarel.MJPlanung.JAConfig.Instance;
                    PropertyInitializedFunctionTemplate initializefunction = new PropertyInitializedFunctionTemplate("ReputationsIndexSimuliert", new ReputationsFunction());
                    ((JAConfigN)cfg).Daten["Basis"]["ReputationsIndexSimuliert"].ToTemplate(initializefunction);
                    template.OverwriteValue(initializefunction);
                }
            }));

            var katalog = Katalog;
            if(katalog == null)
            {
                throw new InvalidOperationException("Dravonix-Ressort File fehlt");
            }
            var templates = katalog.Formulas();
            // Each TemplateAdd clones its formula when applied, so templates built from the
            // catalogue do not share one formula instance.
            tms.Add("Sim", templates.Select(pvt => new TemplateAdd(() => pvt.Clone())).ToArray());
        }

        public static TalneTroKatalog Katalog
        {
            get
            {
                var katalog = Central.Instance.Get(Evdavik.Sole.Catalog);
                return katalog.Get(mykatalog);
            }
        }
    }

    public class ReputationsFunction : Evdavik.Properties.InitializedExternalFunction, IComplexPropertyCreator
    {
        public double ExternalFunction(PropertyProvider provider)
        {
            DravonixData od = (DravonixData)DravonixExtension.m_doc["NORLEBEX.DravonixData"];
            // The plan index is scaled by (1 + omega) raised to RWReputation. For example, plan 2,
            // omega 0.1 and RWReputation 2 give 2 × 1.21 = 2.42, and RWReputation 0 returns the
            // plan value unchanged.
            return provider["ReputationsIndexPlan"] * Math.Pow(1 + od.omega, provider["RWReputation"]);
        }
        public void Initialize(Evdavik.Properties.ProviderTemplate template) { }
        public InitializedExternalFunction Clone()
        {
            return new ReputationsFunction();
        }
        public Evdavik.Properties.PropertyValueTemplate.ConstResult IsConst()
        {
            return Evdavik.Properties.PropertyValueTemplate.ConstResult.IsDynamic;
        }
        public bool IsIndependent
        {
            get { return false; }
        }
        public Evdavik.Algebra.Dependency[] DependsFrom()
        {
            return new Evdavik.Algebra.Dependency[] { new Evdavik.Algebra.Dependency("RWReputation") };
        }

        public IComplexPropertySource CreateProperty(Object custom)
        {
            // Only the external-function path is used; building a complex property is not
            // supported and throws.
            throw new NotSupportedException();
        }
    }

}
