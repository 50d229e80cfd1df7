/*
 * Turns a RiskCatalog model into a lazy sequence of Open XML WordprocessingML elements.
 * GenerateRiskCatalog walks the groups, GenerateRiskAnalysisGroup walks each group's analyses, and
 * GenerateRiskAnalysis emits each risk's title, descriptions and up to three tables. Every level
 * is an iterator, so nothing is built until the caller enumerates the result, and each new
 * enumeration builds new elements. The nested static classes supply a fresh property object on
 * every call, so no Open XML element is ever attached under two parents. The PageBreak flags
 * passed down from the top decide whether analyses and risks are separated by page breaks or by
 * line breaks.
 */
using DocumentFormat.OpenXml;
using DocumentFormat.OpenXml.Wordprocessing;
using RiskExport.Model;
using RiskExport.WordGenerator;
using System;
using System.Collections.Generic;
using System.Linq;
using static RiskExport.WordGenerator.WTable;
using DOW = DocumentFormat.OpenXml.Wordprocessing;

namespace RiskExport
{
    internal static class RiskCatalogGenerator
    {
        /// <summary>
        /// Both headline styles are resolved once and shared by every group, one and two levels
        /// below governingHeadlineLevel; for example, level 1 takes the style ids registered for
        /// levels 2 and 3 in styleIds.
        /// </summary>
        public static IEnumerable<OpenXmlElement> GenerateRiskCatalog(Tuple<int, string>[] styleIds, int governingHeadlineLevel,
            PageBreak pageBreak, bool generateDescriptionTitle, RiskCatalog riskCatalog)
        {
            var headlineId = WordTemplating.LookupStyleId(styleIds, governingHeadlineLevel + 1);
            var subheadlineId = WordTemplating.LookupStyleId(styleIds, governingHeadlineLevel + 2);

            // SelectMany keeps the whole catalog lazy and keeps groups in collection order. No
            // separator is added between groups, because each group opens with its own headline.
            return riskCatalog.Groups.SelectMany(riskAnalysisGroup => GenerateRiskAnalysisGroup(headlineId, subheadlineId, pageBreak, generateDescriptionTitle, riskAnalysisGroup));
        }

        private static IEnumerable<OpenXmlElement> GenerateRiskAnalysisGroup(string headlineId, string subheadlineId, PageBreak pageBreak,
            bool generateDescriptionTitle, RiskAnalysisGroup riskAnalysisGroup)
        {
            yield return Structural.GenerateParagraph(headlineId, riskAnalysisGroup.Title);

            // The first flag suppresses the separator before the first analysis, so separators
            // only ever sit between two analyses and never lead or trail a group.
            var first = true;

            foreach (var riskAnalysis in riskAnalysisGroup.Elements)
            {
                if (!first)
                {
                    // HasFlag tests only the BetweenFields bit, so it works whether that flag is
                    // set alone or combined with others. The cast gives both branches of the
                    // conditional the common type OpenXmlElement.
                    yield return pageBreak.HasFlag(PageBreak.BetweenFields)
                        ? (OpenXmlElement)Structural.GeneratePageBreak()
                        : Structural.GenerateLineBreak();
                }

                foreach (var part in GenerateRiskAnalysis(subheadlineId, pageBreak, generateDescriptionTitle, riskAnalysis))
                {
                    yield return part;
                }

                first = false;
            }
        }

        private static IEnumerable<OpenXmlElement> GenerateRiskAnalysis(string subheadlineId, PageBreak pageBreak,
            bool generateDescriptionTitle, RiskAnalysis riskAnalysis)
        {
            yield return Structural.GenerateParagraph(subheadlineId, riskAnalysis.Title);

            // The same first-flag pattern as in the group loop, here driven by the BetweenRisks
            // bit.
            var first = true;

            foreach (var risk in riskAnalysis.Risks)
            {
                if (!first)
                {
                    yield return pageBreak.HasFlag(PageBreak.BetweenRisks)
                        ? (OpenXmlElement)Structural.GeneratePageBreak()
                        : Structural.GenerateLineBreak();
                }

                // Per risk, the order is: title, optional description subtitle, description,
                // optional additional description, then the evaluation, measure and savings
                // sections.
                yield return GenerateTitle(risk.Title);

                // generateDescriptionTitle governs only the main description's subtitle; the
                // additional description below always gets its subtitle.
                if (generateDescriptionTitle)
                    yield return GenerateSubTitle(risk.Description.Title);

                yield return GenerateDescriptionWithLinebreaks(risk.Description.Content);

                // A null AdditionalDescription emits nothing. Otherwise it is set off from the
                // main description by a line break.
                if (risk.AdditionalDescription != null)
                {
                    yield return Structural.GenerateLineBreak();
                    yield return GenerateSubTitle(risk.AdditionalDescription.Title);
                    yield return GenerateDescriptionWithLinebreaks(risk.AdditionalDescription.Content);
                }

                // Each of the three section generators yields nothing for a null section, so a
                // missing section leaves neither a line break nor a table behind.
                foreach (var part in GenerateRiskEvaluation(risk.RiskEvaluations))
                {
                    yield return part;
                }
                foreach (var part in GenerateMeasure(risk.Measure))
                {
                    yield return part;
                }
                foreach (var part in GenerateSavings(risk.Savings))
                {
                    yield return part;
                }

                first = false;
            }
        }

        private static IEnumerable<OpenXmlElement> GenerateRiskEvaluation(RiskEvaluations riskEvaluations)
        {
            if (riskEvaluations == null)
                yield break;

            yield return Structural.GenerateLineBreak();
            yield return GenerateSubTitle(riskEvaluations.Title);

            // Grid column widths in dxa (twentieths of a point), matching the Dxa type set on the
            // cells: 3085 and 12158 - 1086 = 11072.
            var columns = new[] { 3085, 12158 - 1086 };

            // Each evaluation becomes one row: its title on the left, and occurrence and damage as
            // two stacked paragraphs in the right cell. An empty Evaluations list still yields the
            // subtitle and a table with no rows.
            var evaluations = riskEvaluations.Evaluations
                .Select(ev =>
                    GenerateTableRow(
                        GenerateTableCell(RiskEvaluation.GenerateTableCellProperties(columns[0]), GenerateDescription(ev.Title)),
                        GenerateTableCell(RiskEvaluation.GenerateTableCellProperties(columns[1]), GenerateDescription(ev.Occurence), GenerateDescription(ev.Damage))
                        ))
                .ToArray();

            yield return GenerateTable(RiskEvaluation.GenerateTableProperties(), GenerateTableGrid(columns), evaluations);
        }

        private static IEnumerable<OpenXmlElement> GenerateMeasure(Measure measure)
        {
            if (measure == null)
                yield break;

            yield return Structural.GenerateLineBreak();
            yield return GenerateSubTitle(measure.Title);

            // These are the same two widths as the evaluation table, so both tables line up with
            // each other.
            var columns = new[] { 3085, 12158 - 1086 };
            // Three fixed rows of key and value. Skip(1) puts every paragraph after the first into
            // the right cell, which here is exactly one paragraph.
            var measures = new[]
            {
                new[] { GenerateDescription(measure.Kind.Key), GenerateDescription(measure.Kind.Value) },
                new[] { GenerateDescription(measure.Status.Key), GenerateDescription(measure.Status.Value) },
                new[] { GenerateDescription(measure.Description.Key), GenerateDescription(measure.Description.Value) }
            }
            .Select(paragraphs =>
                    GenerateTableRow(
                        GenerateTableCell(RiskEvaluation.GenerateTableCellProperties(columns[0]), paragraphs[0]),
                        GenerateTableCell(RiskEvaluation.GenerateTableCellProperties(columns[1]), paragraphs.Skip(1).ToArray())
                        ))
                .ToArray();
            yield return GenerateTable(RiskEvaluation.GenerateTableProperties(), GenerateTableGrid(columns), measures);
        }

        private static IEnumerable<OpenXmlElement> GenerateSavings(Savings savings)
        {
            if (savings == null)
                yield break;

            // No subtitle is emitted for this section; savings.Title goes into the first cell of
            // the header row instead.
            yield return Structural.GenerateLineBreak();

            // The five columns hold a label, an operator sign, an amount, the amount's title, and
            // the recommendation.
            var columns = new[] { 4219, 425, 1843, 3544, 6237 };
            // Each row must have exactly five paragraphs, because the Select reads indexes 0 to 4.
            // The "=", "-", "-", "=" signs only lay the figures out as text; nothing is computed
            // here. In the fifth column, row 0 gets a plain cell, row 1 starts a vertical merge
            // and rows 2 to 4 continue it. The recommendation content in row 1 therefore spans
            // rows 1 to 4, and the empty paragraphs in rows 2 to 4 sit in the continuation cells.
            var measures = new[]
            {
                new[]
                {
                    GenerateDescription(savings.Title),
                    GenerateDescription(""),
                    GenerateDescription(""),
                    GenerateDescription(""),
                    GenerateDescription(savings.Recommendation.Title),
                },
                new[]
                {
                    GenerateDescription(savings.MaximumDamage.Content + " " + savings.MaximumDamage.Title),
                    GenerateDescription("="),
                    GenerateDescription(savings.Damage.Content),
                    GenerateDescription(savings.Damage.Title),
                    GenerateDescription(savings.Recommendation.Content),
                },
                new[]
                {
                    GenerateDescription(savings.Occurence.Content + " " + savings.Occurence.Title),
                    GenerateDescription("-"),
                    GenerateDescription(savings.InsuranceCost.Content),
                    GenerateDescription(savings.InsuranceCost.Title),
                    GenerateDescription(""),
                },
                new[]
                {
                    GenerateDescription(""),
                    GenerateDescription("-"),
                    GenerateDescription(savings.OwnRisk.Content),
                    GenerateDescription(savings.OwnRisk.Title),
                    GenerateDescription(""),
                },
                new[]
                {
                    GenerateDescription(""),
                    GenerateDescription("="),
                    GenerateDescription(savings.Saving.Content),
                    GenerateDescription(savings.Saving.Title),
                    GenerateDescription(""),
                },
            }
            .Select((paragraphs, index) =>
                    GenerateTableRow(
                        GenerateTableCell(RiskEvaluation.GenerateTableCellProperties(columns[0]), paragraphs[0]),
                        GenerateTableCell(RiskEvaluation.GenerateTableCellProperties(columns[1]), paragraphs[1]),
                        GenerateTableCell(RiskEvaluation.GenerateTableCellProperties(columns[2]), paragraphs[2]),
                        GenerateTableCell(RiskEvaluation.GenerateTableCellProperties(columns[3]), paragraphs[3]),
                        GenerateTableCell(index == 0
                            ? RiskEvaluation.GenerateTableCellProperties(columns[4])
                            : RiskEvaluation.GenerateTableCellProperties(index == 1, columns[4]), paragraphs[4])
                        ))
                .ToArray();
            // The savings table uses its own style-only table properties rather than the
            // borderless ones shared by the other two tables.
            yield return GenerateTable(RiskEvaluation.GenerateSavingsTablePropeties(), GenerateTableGrid(columns), measures);
        }

        /// <summary>
        /// The run properties are empty, so a title's look comes entirely from the paragraph style
        /// referenced by id.
        /// </summary>
        private static class Title
        {
            public static ParagraphProperties GenerateParagraphProperties()
            {
                return new ParagraphProperties
                {
                    ParagraphStyleId = new ParagraphStyleId() { Val = "RisikonavigatorRisikoberschrift" },
                };
            }

            public static RunProperties GenerateRunProperties()
            {
                return new RunProperties();
            }
        }

        /// <summary>
        /// Plain paragraph style, with a single underline applied directly on the run.
        /// </summary>
        private static class SubTitle
        {
            public static ParagraphProperties GenerateParagraphProperties()
            {
                return new ParagraphProperties
                {
                    ParagraphStyleId = new ParagraphStyleId() { Val = "Standard" },
                };
            }

            public static RunProperties GenerateRunProperties()
            {
                return new RunProperties
                {
                    Underline = new Underline { Val = UnderlineValues.Single },
                };
            }
        }

        /// <summary>
        /// The justification is a parameter, but every caller in this class passes Left.
        /// </summary>
        private static class Description
        {
            public static ParagraphProperties GenerateParagraphProperties(JustificationValues justification)
            {
                return new ParagraphProperties
                {
                    Justification = new Justification { Val = justification }
                };
            }
            public static RunProperties GenerateRunProperties()
            {
                return new RunProperties();
            }
        }

        /// <summary>
        /// Despite its name, this class supplies table and cell properties for all three tables:
        /// evaluations, measures and savings.
        /// </summary>
        private static class RiskEvaluation
        {
            public static TableProperties GenerateTableProperties()
            {
                // The named style is applied, but the explicit borders built below override any
                // borders the style itself would draw.
                return GenerateTableProperties(new TableStyle() { Val = "Tabellenraster" });
            }

            /// <summary>
            /// Only the style is set here; width, borders and the look flags come from that style
            /// alone.
            /// </summary>
            public static TableProperties GenerateSavingsTablePropeties()
            {
                return new TableProperties
                {
                    TableStyle = new TableStyle() { Val = "StrategienavigatorRisikoersparnisTabelle" }
                };
            }

            private static TableProperties GenerateTableProperties(TableStyle tableStyle)
            {
                // Auto type with width "0" leaves the table's size to Word and the grid, and the
                // indent is fixed at 0 dxa.
                var tableWidth = new TableWidth { Width = "0", Type = TableWidthUnitValues.Auto };
                var tableIndentation = new TableIndentation { Width = 0, Type = TableWidthUnitValues.Dxa };

                // All six border kinds are set to None with zero size, so these tables render
                // without lines as direct formatting.
                var topBorder = new TopBorder { Val = BorderValues.None, Color = "auto", Size = 0u, Space = 0u };
                var leftBorder = new LeftBorder { Val = BorderValues.None, Color = "auto", Size = 0u, Space = 0u };
                var bottomBorder = new BottomBorder { Val = BorderValues.None, Color = "auto", Size = 0u, Space = 0u };
                var rightBorder = new RightBorder { Val = BorderValues.None, Color = "auto", Size = 0u, Space = 0u };
                var insideHorizontalBorder = new InsideHorizontalBorder { Val = BorderValues.None, Color = "auto", Size = 0u, Space = 0u };
                var insideVerticalBorder = new InsideVerticalBorder { Val = BorderValues.None, Color = "auto", Size = 0u, Space = 0u };
                var tableBorders = new TableBorders
                {
                    TopBorder = topBorder,
                    LeftBorder = leftBorder,
                    BottomBorder = bottomBorder,
                    RightBorder = rightBorder,
                    InsideHorizontalBorder = insideHorizontalBorder,
                    InsideVerticalBorder = insideVerticalBorder
                };

                // The hex Val is written alongside the explicit flags: special first-row and
                // first-column formatting on, vertical banding off.
                var tableLook = new TableLook
                {
                    Val = "04A0",
                    FirstRow = true,
                    LastRow = false,
                    FirstColumn = true,
                    LastColumn = false,
                    NoHorizontalBand = false,
                    NoVerticalBand = true,
                };

                return new TableProperties
                {
                    TableStyle = tableStyle,
                    TableWidth = tableWidth,
                    TableIndentation = tableIndentation,
                    TableBorders = tableBorders,
                    TableLook = tableLook
                };
            }

            /// <summary>
            /// The cell width is the sum of the widths passed in, and GridSpan is written only for
            /// more than one width. For example, (3085) gives "3085" with no span, while (3085,
            /// 11072) gives "14157" spanning two grid columns. InvariantCulture keeps the number
            /// free of culture-specific formatting.
            /// </summary>
            public static TableCellProperties GenerateTableCellProperties(params int[] widths)
            {
                var cell = new TableCellProperties
                {
                    TableCellWidth = new TableCellWidth()
                    {
                        Width = widths.Sum().ToString(System.Globalization.CultureInfo.InvariantCulture),
                        Type = TableWidthUnitValues.Dxa
                    },
                    TableCellVerticalAlignment = new TableCellVerticalAlignment
                    {
                        Val = TableVerticalAlignmentValues.Top
                    },
                    GridSpan = widths.Length == 1 ? null : new GridSpan() { Val = widths.Length },
                };

                return cell;
            }

            /// <summary>
            /// This overload matches the one above but also adds VerticalMerge: true gives Restart
            /// and false gives Continue. Only the savings table's fifth column uses it.
            /// </summary>
            public static TableCellProperties GenerateTableCellProperties(bool merge, params int[] widths)
            {
                var cell = new TableCellProperties
                {
                    TableCellWidth = new TableCellWidth
                    {
                        Width = widths.Sum().ToString(System.Globalization.CultureInfo.InvariantCulture),
                        Type = TableWidthUnitValues.Dxa
                    },
                    TableCellVerticalAlignment = new TableCellVerticalAlignment
                    {
                        Val = TableVerticalAlignmentValues.Top
                    },
                    GridSpan = widths.Length == 1 ? null : new GridSpan() { Val = widths.Length },
                    VerticalMerge = new VerticalMerge { Val = merge ? MergedCellValues.Restart : MergedCellValues.Continue }
                };

                return cell;
            }
        }

        private static Paragraph GenerateTitle(string title)
        {
            return GenerateParagraph(Title.GenerateParagraphProperties(), Title.GenerateRunProperties(), title);
        }

        private static Paragraph GenerateSubTitle(string title)
        {
            return GenerateParagraph(SubTitle.GenerateParagraphProperties(), SubTitle.GenerateRunProperties(), title);
        }

        /// <summary>
        /// Builds one left-justified paragraph in which each line of the text becomes a run. A run
        /// is created anew for every line, because an Open XML element can belong to only one
        /// parent.
        /// </summary>
        private static Paragraph GenerateDescriptionWithLinebreaks(string description)
        {
            Func<Run> makeBreak = () => new Run(new Break())
            {
                RunProperties = Description.GenerateRunProperties()
            };
            Func<string, Run> makeText = s =>
                new Run(new Text(s))
                {
                    RunProperties = Description.GenerateRunProperties()
                };

            // The text is split on Environment.NewLine only, so line endings of another platform
            // stay inside a line. An empty line becomes a break run; any other line becomes a text
            // run.
            var lines = description.Split(new[] { Environment.NewLine }, StringSplitOptions.None).Select(r => string.IsNullOrEmpty(r) ? makeBreak() : makeText(r));

            // Between neighbouring runs, the selector passed to Join asks for a new break run,
            // except before a run that already holds a Break, where it returns null. For example,
            // "a", "", "b" gives text, break, text: the selector returns null between "a" and the
            // break, and a new break between the break and "b".
            var paragraph = new Paragraph(lines.Join((p, n) => n.ChildElements.OfType<Break>().Any() ? null : makeBreak()))
            {
                ParagraphProperties = Description.GenerateParagraphProperties(JustificationValues.Left)
            };

            return paragraph;
        }

        /// <summary>
        /// Here the whole string goes into a single Text run, so any newlines in it are not turned
        /// into breaks.
        /// </summary>
        private static Paragraph GenerateDescription(string description)
        {
            return GenerateParagraph(Description.GenerateParagraphProperties(JustificationValues.Left), Description.GenerateRunProperties(), description);
        }


        /// <summary>
        /// The property objects are attached as given, so each call needs fresh instances, which
        /// all callers here create per call.
        /// </summary>
        private static Paragraph GenerateParagraph(ParagraphProperties paragraphProperties, RunProperties runProperties, string text)
        {
            var paragraph = new Paragraph(
                new Run(new Text(text))
                {
                    RunProperties = runProperties
                })
            {
                ParagraphProperties = paragraphProperties
            };
            return paragraph;
        }
    }
}
