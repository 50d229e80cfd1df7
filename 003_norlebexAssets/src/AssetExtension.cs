/*
 * Registers an extension that ties the NORLEBEX.Vermoegen article catalogue into the planning
 * tables. On load it walks each target of the catalogue's classification tree and requires a
 * mapping for it in the Plan and Sim data sections. In the Plan and Ist input sections and in the
 * Plan report, it replaces the line matching the target with the lines generated from that
 * target's child tree. It then registers template modifiers that swap each target's value template
 * for the catalogue's data lines. After document data loads, the auto-created NORLEBEX.Inventar
 * stock is bound to its document.
 */
using System;
using Evdavik.Documents;
using Evdavik.Infrastructure.Attributes;
using static teldarel.data.JAConfig;
using Datatable = teldarel.data.JAConfig.DataSection;
using Evdavik.Tools;
using Evdavik.Inventory;
using Evdavik.Properties;
using System.Windows.Forms;
using Evdavik.ExcImport;
using Evdavik.Destiny;
using Evdavik;
using System.Linq;
using teldarel.MJPlanung;


namespace norlebex.Assets
{
      static class Katalog
      {
            static ArticleDefinition m_def;
            /// <summary>
            /// Katalog
            /// </summary>
            public static ArticleDefinition Def
            {
                  // Each get looks the definition up again in the central catalogue under
                  // NORLEBEX.Vermoegen, the key the ConfigFile attribute on AssetExtension
                  // registers.
                  get
                  {
                        m_def =
                                Central.Instance.Get(Sole.Catalog).Get<ArticleDefinition>("NORLEBEX.Vermoegen");
                        return m_def;
                  }
            }
      
      }
      /// <summary>
      /// Registers the asset extension and its catalogue config. It also adds the AssetStock member
      /// "NORLEBEX.Inventar" to each document.
      /// </summary>
      [ConfigFile("NORLEBEX.Vermoegen", "ArticleDefinition", typeof(ArticleDefinition))]
      [Extension ("Assets", "Vermögensverwaltung")]
      class AssetExtension : Extension
      {
            public AssetExtension()
            {
                  m_DisplayName = "Vermögensverwaltung";
                  // AutoCreate makes the AssetStock member exist in every document under the name
                  // that AfterLoadData later searches for.
                  AddSpecification(
      						new MemberSpecification("NORLEBEX.Inventar", typeof(AssetStock), "InventoryStock"){
      							AutoCreate=true
      						}
      					);
            }
            public override void OnLoad()
            {
                  base.OnLoad();
                  JAConfig jahc = JAConfig.Instance;
                  // mappings for the vermoegens groups
                  ArticleGroup group = Katalog.Def.Classification;
                  // datatable_Ist is read from the Plan data section, matching the "Plan-JA"
                  // wording of the first exception below.
                  Datatable datatable_Ist = jahc.Daten["Plan"];
                  Datatable datatable_Sim = jahc.Daten["Sim"];

    var inputPlan = jahc.Input["Plan"];
                  var inputIst = jahc.Input["Ist"];
                  TableReportInfo report = null;

                  // If there is no Plan report, report stays null and the report splice further
                  // down is skipped.
                  jahc.Reports.TryGetValue ("Plan", out report);
                  foreach (string target in group.AllTargets)
                  {
                        // A target without a data mapping aborts the whole load with
                        // InvalidProgramException.
                        if (datatable_Ist[target] == null)
                              throw new InvalidProgramException(String.Format("Vermögens-Mapping to {0} not found in Plan-JA", target));
                        if (datatable_Sim[target] == null)
                              throw new InvalidProgramException(String.Format("Vermögens-Mapping to {0} not found in Sim-JA", target));
                        ArticleGroup childTree = group.GetTreeThatMapsTo(target);
                        // n is how many lines replace the single target line; InputLines and
                        // ReportLines must supply at least n entries.
                        int n = childTree.Length;

        foreach (var inputSection in inputPlan.InputSections)
                        {
                              if (inputSection.lines != null)
                              {
                                    // Only the first line whose membername equals the target,
                                    // ignoring case, is replaced.
                                    var toinsert = 
                                          inputSection.lines.FirstOrDefault(il=>string.Equals(il.membername, target, StringComparison.OrdinalIgnoreCase));
                                    if (toinsert != null)
                                    {
                                          int k = Array.IndexOf(inputSection.lines, toinsert);
                                          // Splice example: 5 lines, target at k=2, n=3 gives 7
                                          // lines: old 0-1, then child lines at 2-4, then old 3-4
                                          // at 5-6. With n=0 the target line is simply dropped.
                                          InputLine[] newarr = new InputLine[inputSection.lines.Length - 1 + n];
                                          Array.Copy(inputSection.lines, 0, newarr, 0, k);
                                          Array.Copy(childTree.InputLines(toinsert), 0, newarr, k, n);
                                          Array.Copy(inputSection.lines, k + 1, newarr, k + n, inputSection.lines.Length - 1 - k);
                                          inputSection.lines = newarr;
                                    }
                              }
                        }

                        // Same splice as for Plan, applied to the Ist input sections.
                        foreach (var inputSection in inputIst.InputSections)
                        {
                              if (inputSection.lines != null)
                              {
                                    var toinsert = 
                                          inputSection.lines.FirstOrDefault(il=>string.Equals(il.membername, target, StringComparison.OrdinalIgnoreCase));
                                    if (toinsert != null)
                                    {
                                          int k = Array.IndexOf(inputSection.lines, toinsert);
                                          InputLine[] newarr = new InputLine[inputSection.lines.Length - 1 + n];
                                          Array.Copy(inputSection.lines, 0, newarr, 0, k);
                                          Array.Copy(childTree.InputLines(toinsert), 0, newarr, k, n);
                                          Array.Copy(inputSection.lines, k + 1, newarr, k + n, inputSection.lines.Length - 1 - k);
                                          inputSection.lines = newarr;
                                    }
                              }
                        }
                        if (report != null)
                        {
                              // Report lines are matched on formatcontent1, not on a member name.
                              var toinsert = report.lines.FirstOrDefault(il=>string.Equals(il.formatcontent1, target, StringComparison.OrdinalIgnoreCase));
                              if (toinsert != null)
                              {
                                    int k = Array.IndexOf(report.lines, toinsert);
                                    ReportLine[] newarr = new ReportLine[report.lines.Length - 1 + n];
                                    Array.Copy(report.lines, 0, newarr, 0, k);
                                    Array.Copy(childTree.ReportLines(toinsert), 0, newarr, k, n);
                                    Array.Copy(report.lines, k + 1, newarr, k + n, report.lines.Length - 1 - k);
                                    report.lines = newarr;
                              }
                        }
                  }
                  // Template modifiers are registered only after all splices, on the default
                  // modifier set.
                  OnTemplateInitialize(Central.Instance.Get(TemplateModifierSet.DefaultInstance));

            }
            
            protected void OnTemplateInitialize(ITemplateModifierSet tms)
            {
                  ArticleGroup def = Katalog.Def.Classification;
                  // Each modifier's closure captures its own target; the safe template is fetched
                  // before RemoveValue because it is the source for the data lines added back.
                  var planmodifiers = def.AllTargets.Select(
                                    target =>
                                          new GenericTemplateModifier((PropertyTemplate template) =>
                                          {
                                                PropertyValueTemplate vt = template.GetSafeTemplate(target);
                                                // remove the original data
                                                template.RemoveValue(target);
                                                template.AddValues(def.DataLines(vt, true).ToArray());
                                          }
                                          )).ToArray();
                  var simmodifiers = def.AllTargets.Select(
                                    target =>
                                          new GenericTemplateModifier((PropertyTemplate template) =>
                                          {
                                                PropertyValueTemplate vt = template.GetSafeTemplate(target);
                                                // remove the original data
                                                template.RemoveValue(target);
                                                template.AddValues(def.DataLines(vt, false).ToArray());
                                          }
                                          )).ToArray();
                  // Ist and Sim templates get DataLines(..., true); every other template except
                  // Parameter gets DataLines(..., false), and Parameter gets neither.
                  tms.Add(x => x == "Ist" || x == "Sim", planmodifiers);
                  tms.Add(x => x != "Ist" && x != "Sim" && x != "Parameter", simmodifiers);

 				      // Sim also receives two double data templates, built by factories when the
 				      // overwrite is applied.
 				      tms.Add("Sim",
                     new TemplateOverwrite(() => new PropertyDataTemplate<double>("MittelzuflussEigenveranlagung")),
                     new TemplateOverwrite(() => new PropertyDataTemplate<double>("WachstumBanknotenumlauf"))
					      );
            }
            public override void AfterLoadObject(IDocumentMember dm)
            {
                  base.AfterLoadObject(dm);
            }
            public override void AfterLoadData(DocExtension de)
            {
                  base.AfterLoadData(de);
                  foreach (IDocumentMember dm in de.GetMember())
                  {
                        if (dm.Name == "NORLEBEX.Inventar")
                        {
                              // Every inventory in the stock is given the loaded document through
                              // AssetStock.SetDocument.
                              AssetStock stock = (dm.Document[dm.Name]) as AssetStock;
                              stock.SetDocument(de.document);
                        }
                  }
            }
      }
}
