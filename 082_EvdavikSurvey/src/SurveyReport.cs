/*
 * Builds a table that scores a set of survey objects. RenderTable writes a header with a score
 * column and one column per catalog scale. For each survey object it then lets RenderSurvey append
 * a block of rows, and it ends with a weighted total row. RenderSurvey adds rows to the shared
 * table field and returns that survey's score, so it only works after RenderTable has created the
 * table. SetDocument must supply results beforehand, or RenderTable throws.
 */
using System;
using System.Linq;
using System.Drawing;
using Evdavik.Controls;
using Evdavik.Render;
using Evdavik.Documents;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Elements.Table;
//using norlebex.uprofil.data;
//using teldarel.data;

namespace Evdavik.Survey
{
    [Report("SurveyReport", "Survey Auswertung")]
    public class SurveyReport : TableRenderInfo, IRenderDocument
    {
        private SurveyResults m_results;
        
        public SurveyReport()
        {
            // Two label columns (the first header cell spans 2), the score column and one column
            // per scale give the span used for spacer rows.
            m_colspan = SurveyExtension.Katalog.scales.Count() + 3;
        }

        void IRenderDocument.SetDocument(IDocument doc)
        {
            // Results come from the document entry under this key; a null result is rejected when
            // rendering.
            m_results = new SafeWrap<SurveyResults>(doc, "NORLEBEX.SURVEY").Content;
        }

        int m_colspan;
        public override void RenderTable(RenderLayoutArgs r)
        {
            if (m_results == null)
            {
                throw new ArgumentNullException("SurveyReport-results"); 
            }

            table = new TableDef();
            table.align = ContentAlignment.TopLeft;
            TableRow row = table.AddRow();
            row.CopyProperties(TableStyles.Header);
            row.AddCell("", false).colspan = 2;
            row.AddCell("score",false);
            for(int i=0; i<SurveyExtension.Katalog.scales.Count(); i++)
            {
                row.AddCell(SurveyExtension.Katalog.scales[i].name, false);
            }

            // Each survey contributes Weight/totalweights of its score, e.g. weights 2 and 3 with
            // scores 10 and 20 give 0.4*10 + 0.6*20 = 16.
            double totalweights = (from x in m_results.objects select x.Weight).Sum();
            double totalsum = 0;
            foreach(SurveyObject o in m_results.objects)
            {
                // RenderSurvey appends this survey's rows as a side effect, so all survey blocks
                // precede the total row.
                totalsum += o.Weight/totalweights * RenderSurvey(o, totalweights);
            }
           
            row = table.AddRow();
            row.CopyProperties(TableStyles.Header);
            row.AddCell("Gesamt",false).colspan = 2;
            row.AddCell(totalsum.ToString("0.#"),false);
            for (int i=0; i<SurveyExtension.Katalog.scales.Count(); i++)
            {
                // When Classify returns null the cell gets no rating text.
                row.AddCell(SurveyExtension.Katalog.scales[i].Classify(totalsum)?.rating,false);
            }
            row = table.AddRow();

            TableStyles.DefaultTableFrame(table);
            table.Render(r.g);
        }

        public double RenderSurvey(SurveyObject survey, double sumsurveys)
        {
            // With no catalog survey matching the condition, no folder rows are written and the
            // survey scores 0.
            var root = SurveyExtension.Katalog.surveys.Where(x => x.SurveyCondition == survey.Condition).FirstOrDefault();
            TableRow row;
            double sum=0;
            if(root != null)
            {
                double totalweights = (from x in root.folders select x.weight).Sum();
                int folderscount = root.folders.Count();
                foreach(var folder in root.folders)
                {
                    
                    row = table.AddRow();
                   
                    row.AddCell(folder.label,false);
                    // A folder's weight is its share of all folder weights in this survey, shown
                    // as a percentage.
                    double weight = folder.weight/totalweights;
                    row.AddCell($"{weight.ToString("0.#%")}",false);
                    // The folder value is Zähler divided by Nenner, both evaluated on the same
                    // answers and folder count.
                    var value = folder.Zähler(survey.answers, folderscount)/folder.Nenner(survey.answers, folderscount);
                    // The survey score is the weighted sum of folder values.
                    sum+=value*weight;
                    row.AddCell($"{value.ToString("0.#")}",false);
                    for(int i=0; i<SurveyExtension.Katalog.scales.Count(); i++)
                    {
                        row.AddCell(SurveyExtension.Katalog.scales[i].Classify(value)?.rating,false);
                    }
                }
            }
            
            row = table.AddRow();
            // The title row follows its folder rows and closes the block.
            row.CopyProperties(TableStyles.Title);
            row.AddCell(survey.Label,false);
            row.AddCell($"{(survey.Weight/sumsurveys).ToString("0.#%")}",false);
            row.AddCell($"{sum.ToString("0.#")}",false);
            for(int i=0; i<SurveyExtension.Katalog.scales.Count(); i++)
            {
                row.AddCell(SurveyExtension.Katalog.scales[i].Classify(sum)?.rating,false);
            }
            row = table.AddRow();
            // One empty cell spanning every column separates this survey block from the next.
            row.AddCell(" ",false).colspan = m_colspan;
            return sum;
        }
    }
}
