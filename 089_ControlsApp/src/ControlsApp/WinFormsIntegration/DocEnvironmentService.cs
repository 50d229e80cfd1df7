/*
 * Builds a SimBuisnessLayer.DocEnvironment from an IDocument so hosted controls can read findings,
 * Plan and Ist yearly snapshots, user settings, alternatives and position metadata. Create fills a
 * SimBuisnessLayer.Document from the document and from Evdavik.Central.Instance, wraps it, and
 * cuts the periodicity choices down to one yearly entry. SupportedPositions reads the global plan
 * template, keeps double-typed positions, has them arranged into a hierarchy and copies that tree
 * into DisplayPosition nodes. CompositePositions answers lookups by name against the same global
 * template.
 */
using System;
using Evdavik.Documents;
using Evdavik.Framework.Infrastructure;
using Evdavik.Services;
using System.Linq;
using System.Collections.Generic;
using Evdavik.Framework.Simulation;
using System.Windows.Forms.ComponentModel;
using Evdavik.Framework.Snapshot;
using Evdavik.Sim;
using SimBuisnessLayer;


namespace ControlsApp.WinFormsIntegration
{
    public static class DocEnvironmentService
    {
        /// <summary>
        /// Every call builds a new Document and environment, so nothing is shared between callers;
        /// a null doc throws ArgumentNullException before any data is read.
        /// </summary>
        public static SimBuisnessLayer.DocEnvironment Create(IDocument doc)
        {
            if (doc == null)
                throw new ArgumentNullException("DocEnvironmentService.doc");

            // Findings are read once because they feed two properties: Findings, which falls back
            // to a new empty Findings when null, and Alternatives.
            var findings = doc.Findings();

            // Plan and Ist are yearly snapshots keyed by each entry's Stichtag. Alternatives falls
            // back to the single definition below when findings is null or its Alternatives is
            // null.
            var document = new SimBuisnessLayer.Document()
            {
                Findings = findings ?? new Findings(),
                RPL = Evdavik.Aggr.DefaultResultLabel.Create(doc),
                UserSettings = doc.Get<Evdavik.Aggr.UserSettings>("Evdavik.US"),
                Niveaus = Evdavik.Central.Instance.NiveausRequested(),
                Plan = ProviderSnapshots.Yearly(doc.PlanJahresabschluesse(), ja => ja.Stichtag),
                Ist = ProviderSnapshots.Yearly(doc.IstJahresabschluesse(), ja => ja.Stichtag),
                ErrorHandler = Evdavik.Central.Instance.Get(Evdavik.Sole.ErrorHandler),
                Alternatives = findings?.Alternatives ?? new AlternativeDefinitions()
                {
                    Definitions = new AlternativeDefinition[]
                    {
                        new AlternativeDefinition
                        {
                            // The fallback has exactly one alternative, number 0, with yearly
                            // periodicity.
                            Nr = 0,
                            Label = "Ohne Massnahmen",
                            Periodicity = MonthlyTimeSpan.Year
                        }
                    }
                },
                SupportedPositions = SupportedPositions(doc),
                CompositePositions = new CompositePositions(),
                SensitivityService = new teldarel.uprofil.data.SensitivityService(doc)
            };

            // Clearing before adding leaves exactly one periodicity entry, "Yearly" with value
            // "12", whatever the constructor put in the list.
            var control = new SimBuisnessLayer.DocEnvironment(document);
            control.periodicityList.Clear();
            control.periodicityList.Add(new KeyValuePair<string, string>("Yearly", "12"));

            return control;

        }

        /// <summary>
        /// The labels come from the same result label source used for RPL. The returned tree has
        /// the shape produced by CreateHiearchyFromReport, with the nodes converted to this
        /// namespace's DisplayPosition.
        /// </summary>
        private static IList<IDisplayPosition> SupportedPositions(IDocument doc)
        {
            var root = Evdavik.Services._GlobalTemplates.GlobalTemplates(Evdavik.Central.Instance).plantemplate.SourceTemplate;
            var labels = Evdavik.Aggr.DefaultResultLabel.Create(doc);
            // Only templates whose DataType is double pass, so a position of any other type never
            // shows up in the list.
            var list = (from p in root.GetTemplates() where p.DataType == typeof(double) select new Evdavik.Aggr.PositionList.DisplayPosition(p.Name, labels.ResultPosition.PositionLabel(p.Name, Evdavik.Formatting.FormatGrading.Bars))).ToList();
            var hirachie = new Evdavik.Aggr.PositionList.PositionListService(doc).CreateHiearchyFromReport(list);
            // The hierarchy is rebuilt node by node rather than cast, because its nodes are
            // Evdavik.Aggr.PositionList.DisplayPosition and the result must be the unqualified
            // DisplayPosition type.
            var copied = copyPositions(hirachie);
            return copied.Cast<IDisplayPosition>().ToList();

            // Recursive, depth-first, and keeps sibling order; a node with no children gets no
            // AddChildren call. Each child is cast to Evdavik.Aggr.PositionList.DisplayPosition,
            // so a child of another type throws InvalidCastException.
            IList<DisplayPosition> copyPositions(IEnumerable<Evdavik.Aggr.PositionList.DisplayPosition> oldPositions)
            {
                IList<DisplayPosition> list = new List<DisplayPosition>();
                foreach (var old in oldPositions)
                {
                    var p = new DisplayPosition(old.Name, old.Label);
                    if (old.Children.Count() > 0)
                    {
                        var children = copyPositions(old.Children.Cast<Evdavik.Aggr.PositionList.DisplayPosition>());
                        p.AddChildren(children);
                    }
                    list.Add(p);
                }

                return list;
            }
        }



        /// <summary>
        /// Holds no state; each GetComposites call fetches the global plan template again.
        /// </summary>
        private class CompositePositions : ICompositePositions
        {
            public CompositePositions()
            {
            }

            public SimBuisnessLayer.CompositePosition GetComposites(string name)
            {
                var root = Evdavik.Services._GlobalTemplates.GlobalTemplates(Evdavik.Central.Instance).plantemplate.SourceTemplate;
                var template = root.GetTemplate(name);

                // A null template or any template that is not a double PropertyFormulaTemplate
                // fails this test and falls through to null.
                if (template is Evdavik.Algebra.Variables.PropertyFormulaTemplate && template.DataType == typeof(double))
                {
                    var multiply = template.PrepareMultiply(root);
                    // Only an additive multiply counts. The composite is named after its first
                    // root, so at least one root is required because First throws on an empty
                    // sequence.
                    if (multiply != null && multiply.IsAdditive == true)
                    {
                        return new SimBuisnessLayer.CompositePosition()
                        {
                            Name = multiply.roots.First().Name,
                            Components = multiply.parts.Select(x => x.Name).ToArray()
                        };
                    }
                }

                // Null tells the caller that the name has no composite breakdown.
                return null;
            }
        }

    }
}
