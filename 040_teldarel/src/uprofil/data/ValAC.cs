using Evdavik.Aggr;
using Evdavik.Documents;
using System.Xml.Serialization;
using Evdavik.Infrastructure.Attributes;
using teldarel.data;
using norlebex.Jitter;
// using Evdavik.Aggr.Plananpassungen; (namespace declared nowhere)

namespace teldarel.uprofil.data
{
    [Extension("AC", "Intertemporale Parameter")]
    public class ACExtension : Extension
    {

        public ACExtension()
            : base()
        {
            this.AddSpecification(SimResult.AC.DefaultSpecification("ACParam", new DefaultOverwriteMerger(SimResult.AC, "Abbruchbedingung/KapInterval", null)));
            // the findings of the last run, read by the valuations (084 UWDocument) and written after a run
            this.AddSpecification(new MemberSpecification<Evdavik.Sim.Findings>(SimResult.Findings));
            this.m_DisplayName = "TELDAREL AC";
        }
        /// <summary>
        /// Kopiert Werte aus den AC-Parametern in die Prozesse der Planparameter.
        /// </summary>
        public override void AfterLoadData(DocExtension extension)
        {
            base.AfterLoadData(extension);

            // The loaded parameters are cleared afterwards even when they were empty. They are
            // therefore applied only once, directly after loading.
            var acparammbr = extension.GetMember(SimResult.AC.ID);
            var acparam = (ACParam)acparammbr.DataObject;
            if (!acparam.IsEmpty)
            {
                var jitters = acparammbr.Document.Get(teldarel.data.JA.PLANPARAMETER);
                if (jitters.Prozesse == null)
                    jitters.Prozesse = new ARProcesse();

                // Quantity and price both take the InnerUmsatz value.
                CopyValue(acparam.InnerUmsatz, jitters.Prozesse, Evdavik.Properties.StringID<Fluct>.Create("menge"));
                CopyValue(acparam.InnerUmsatz, jitters.Prozesse, Evdavik.Properties.StringID<Fluct>.Create("preis"));
                CopyValue(acparam.InnerMaterial, jitters.Prozesse, Evdavik.Properties.StringID<Fluct>.Create("material"));
                CopyValue(acparam.InnerPersonal, jitters.Prozesse, Evdavik.Properties.StringID<Fluct>.Create("personal"));
                CopyValue(acparam.InnerSonstiges, jitters.Prozesse, Evdavik.Properties.StringID<Fluct>.Create("sonstiges"));
            }
            acparam.Clear();
        }

        private void CopyValue(double? value, ARProcesse processe, Evdavik.Properties.StringID<Fluct> schwankung)
        {
            // Overwrites A1 of an existing process and keeps its other fields. Otherwise a new
            // process is created with only its name and A1 set.
            if (value != null && value != 0)
            {
                if (processe.ContainsKey(schwankung))
                    processe[schwankung].A1 = value.Value;
                else
                    processe[schwankung] = new ARParameter { name = schwankung, A1 = value.Value };
            }
        }

    }

    [Extension("CorrelationMeasure", "Korrelationsmessung")]
    public class CorrelationExtension : Extension
    {
        public CorrelationExtension() 
            : base()
        {
            this.AddSpecification(SimResult.Correlation.DefaultSpecification("CorrelationRequest"));
            this.m_DisplayName = "Korrelationsmessung";
        }
    }
}
