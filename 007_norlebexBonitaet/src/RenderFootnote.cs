/*
 * Renders a one-column note table beneath the credit report. It shows the reason for special
 * treatment, then either the manually assigned grade with its probability of default, or a
 * probability derived from the financial-ratio rating through R15_To_P. Four labelled comment
 * blocks follow, each trailed by a 40-high spacer row. SetDocument must be called before
 * RenderTable.
 */
using System;
using Evdavik.Render;
using Evdavik.Elements.Table;
using System.Drawing;
using Evdavik.Documents;
using Evdavik.Algebra;
using norlebex.uprofil.data;
using teldarel.data;
using teldarel.commands;
using Evdavik.Properties;
using norlebex.uprofil;
using Evdavik.Key;
using Evdavik.Elements.Diagram;
using Evdavik;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Aggr;
using Evdavik.Services;
using Evdavik.Formatting;
using static teldarel.data.JAConfig;
using teldarel.MJPlanung;
using teldarel.risiken.ProbabilityOfDefault;

namespace norlebex.Bonitaet
{
    public class RenderFootnote : TableRenderInfo, IRenderDocument
    {


        #region Data

        private IDocument m_doc;

        #endregion
        #region Constructors

        public RenderFootnote()
        {
            HorzCenterOnPage = false;
        }


        #endregion
        #region Methods

        public override void RenderTable(RenderLayoutArgs r)
        {
            table = new TableDef();
            var bonitaet = m_doc.Get(BonitaetExtension.Bonitaet); 
            var mjrs = m_doc.Get( UP.Finanzkennzahlen );
           
            
            table.CopyProperties( TableStyles.Regular );
            table.align = ContentAlignment.TopLeft;
            // RatingGrund is used directly as an index into the FormBonitaet.RatingGrund table.
            table.AddRow().AddCell(String.Format("Grund für Sonderbehandlung : {0}", FormBonitaet.RatingGrund[bonitaet.RatingGrund]));
            // Any reason above zero switches to the grade assigned by hand. Zero or below uses the
            // rating computed from the financial ratios.
            if (bonitaet.RatingGrund > 0)
            {
                table.AddRow().AddCell(String.Format("zugewiesenes Rating : {0}", FormBonitaet.RatingNoten[bonitaet.RatingNote]));
                var r9 = table.AddRow().AddCell(String.Format("Netto-PD : {0}", FormBonitaet.RatingPoD[bonitaet.RatingNote]));
                r9.bold = true;
            }
            else
            {
                // The "0.00%" pattern multiplies by 100, so 0.0123 is shown as "1.23%".
                var r9 = table.AddRow().AddCell(String.Format("Netto-PD : {0:0.00%}", R15_To_P((float)mjrs.Rating())));
                r9.bold = true;
            }
            table.AddRow().AddCell("Kommentar Rating");
            table.AddRow().AddCell(bonitaet.KommentarRating);
            // An empty row with a minimum height leaves writing space below each comment.
            table.AddRow().minheight = 40;
                
            table.AddRow().AddCell("Kommentar Covenants");
            table.AddRow().AddCell(bonitaet.KommentarCovenants);
            table.AddRow().minheight = 40;
                
            table.AddRow().AddCell("Kommentar Allgemein 1");
            table.AddRow().AddCell(bonitaet.KommentarAllg1);
            table.AddRow().minheight = 40;
                
            table.AddRow().AddCell("Kommentar Allgemein 2");
            table.AddRow().AddCell(bonitaet.KommentarAllg2);
            table.AddRow().minheight = 40;
                
            table.Columns[0].minwidth = 40;
            // The single column may stretch to the page width minus 20.
            table.Columns[0].maxwidth = (int)Math.Round(r.pagewidth) - 20;
            table.Render(r.g);
            table.usefullwidth(r.g, (int)(Math.Round(r.pagewidth)));
        }
        
        public void SetDocument(IDocument doc)
        {
            m_doc = doc;
        }
        /// <summary>
        /// Converts a rating value to a probability as rfaktor * value^rpotenz, using the risk
        /// options. For example, with hypothetical options rfaktor 0.001 and rpotenz 2, the value 3
        /// gives 0.009. NaN is returned unchanged, and Math.Pow yields NaN for a negative value
        /// with a fractional power.
        /// </summary>
        public static float R15_To_P(float value)
        {
            if (float.IsNaN(value)) return value;

            var options = SimOptions.RisikoOptions();
            return (float)(options.rfaktor * Math.Pow(value, options.rpotenz));
        }
        #endregion
    }
}
