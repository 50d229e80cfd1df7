/*
 * Prepares a Word template for export by reading its style definitions, finding placeholder
 * paragraphs and replacing them with generated content. Headline styles are recognised by a style
 * name made of "heading" and a number. The same parsing builds both the level-to-id list used by
 * LookupStyleId and the id-to-level map that gives each placeholder the level of its nearest
 * preceding headline. InsertExportStyles appends four custom styles to the styles part. Each one
 * is skipped when its id already exists or there is no styles part, so the call can repeat on one
 * document.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using DocumentFormat.OpenXml;
using DocumentFormat.OpenXml.Packaging;
using DocumentFormat.OpenXml.Wordprocessing;
using RiskExport.WordGenerator;

namespace RiskExport
{
    /// <summary>
    /// Extension and helper methods that work on the main document part of an open
    /// WordprocessingDocument and change it in place.
    /// </summary>
    internal static class WordTemplating
    {
        /// <summary>
        /// Ids of the custom styles created below; each insert method compares existing style ids
        /// against its constant before appending, so a style is added at most once per document.
        /// </summary>
        public const string SollUndIstTableStyleId = "StrategienavigatorSoll-IstTabelle";
        public const string RelevanzSkalaTableStyleId = "StrategienavigatorRelevanzskalaTabelle";
        public const string RiskSavingsTableStyleId = "StrategienavigatorRisikoersparnisTabelle";
        public const string RisikoTitleStyleId = "RisikonavigatorRisikoberschrift";
        public const string StandardStyleId = "Standard";

        /// <summary>
        /// Compared against style names (not style ids) with StartsWith, so "heading 1" and
        /// "heading1" both qualify while "Heading 1" does not.
        /// </summary>
        const string HeadingPrefix = "heading";

        /// <summary>
        /// Returns (level, styleId) pairs, e.g. a style named "heading 2" with id "berschrift2"
        /// yields (2, "berschrift2"); an empty sequence comes back when there is no styles part or
        /// no Styles element.
        /// </summary>
        public static IEnumerable<Tuple<int, string>> LocateHeadlineStyles(this WordprocessingDocument document)
        {
            if (document.MainDocumentPart.StyleDefinitionsPart == null)
                return Enumerable.Empty<Tuple<int, string>>();

            var styles = document.MainDocumentPart.StyleDefinitionsPart.Styles;
            if (styles == null)
                return Enumerable.Empty<Tuple<int, string>>();

            // Names that start with the prefix but carry no number, such as "heading", parse to
            // null and are dropped; ToArray makes the result a fixed snapshot of the current
            // styles.
            return styles.Elements<Style>()
                .Where(s => s.StyleName.Val.Value.StartsWith(HeadingPrefix))
                .Select(s => Tuple.Create(ParseHeadlineLevel(s), s.StyleId.Value))
                .Where(t => t.Item1.HasValue)
                .Select(t => Tuple.Create(t.Item1.Value, t.Item2))
                .ToArray();
        }

        /// <summary>
        /// Finds the table style that derives from no other style, used as BasedOn for the inserted
        /// table styles; yields an empty string when none exists.
        /// </summary>
        public static string LocateTableBaseStyle(this WordprocessingDocument document)
        {
            if (document.MainDocumentPart.StyleDefinitionsPart == null)
                return string.Empty;

            var styles = document.MainDocumentPart.StyleDefinitionsPart.Styles;
            if (styles == null)
                return string.Empty;

            // SingleOrDefault throws InvalidOperationException if more than one root table style
            // is present, and returns null (turned into "") when there is none.
            return styles.Elements<Style>()
                .Where(s => s.Type == StyleValues.Table && s.BasedOn == null)
                .Select(s => s.StyleId.Value)
                .SingleOrDefault() ?? string.Empty;
        }

        /// <summary>
        /// A paragraph matches only when its whole InnerText equals one of the ids, so a
        /// placeholder sharing a paragraph with other text is not found.
        /// </summary>
        public static IEnumerable<Placeholder> LocatePlaceholders(IEnumerable<string> templateIds, WordprocessingDocument document)
        {
            // The HashSet makes each paragraph test a constant-time lookup; duplicate ids in
            // templateIds collapse into one entry.
            var ids = new HashSet<string>(templateIds);
            // ToArray at the end forces the lazy ApplyGoverningHeadlineLevel to run once here, so
            // every returned Placeholder already has its level set.
            return document.MainDocumentPart.Document.Body.Descendants<Paragraph>()
                .Where(t => ids.Contains(t.InnerText))
                .Where(ExcludeTableOfContentsHits)
                .Select(e => new Placeholder { Id = e.InnerText, Element = e })
                .ApplyGoverningHeadlineLevel(document)
                .ToArray();
        }

        /// <summary>
        /// Maps a headline level to a style id taken from LocateHeadlineStyles output; ToDictionary
        /// throws ArgumentException if two styles parse to the same level.
        /// </summary>
        public static string LookupStyleId(this IEnumerable<Tuple<int, string>> styleIds, int headlineLevel)
        {
            var dict = styleIds.ToDictionary(t => t.Item1, t => t.Item2);
            // Fallback builds the style name instead of an id, e.g. level 3 gives "heading 3".
            if (!dict.ContainsKey(headlineLevel))
                return string.Format("{0} {1}", HeadingPrefix, headlineLevel);
            return dict[headlineLevel];
        }

        /// <summary>
        /// Each step appends one style only if its id is absent, so repeated calls leave the styles
        /// part unchanged after the first.
        /// </summary>
        public static void InsertExportStyles(string tableBaseStyle, WordprocessingDocument document)
        {
            InsertSollUndIstTableStyle(tableBaseStyle, document);
            InsertRisikoTableStyle(tableBaseStyle, document);
            InsertRisikoSavingsTableStyle(tableBaseStyle, document);
            InsertRisikoTitleStyle(document);
        }

        /// <summary>
        /// Puts newElements where oldElement stood, in the given order, then detaches oldElement.
        /// </summary>
        public static void ExchangePlaceholderWith(this OpenXmlElement oldElement, params OpenXmlElement[] newElements)
        {
            var self = oldElement;
            var previous = self.PreviousSibling();
            // Without a previous sibling, each element goes to index 0 of the parent; iterating in
            // reverse makes the final order match, e.g. [A,B,C] inserts C, then B, then A, giving
            // A B C ahead of the old element.
            if (previous == null)
            {
                foreach (var newElement in newElements.AsEnumerable().Reverse())
                    self.Parent.InsertAt(newElement, 0);
            }
            else
            {
                // Each InsertAfterSelf lands directly after previous, so reverse iteration again
                // restores the order: P C, then P B C, then P A B C.
                foreach (var newElement in newElements.AsEnumerable().Reverse())
                    previous.InsertAfterSelf(newElement);
            }
            // Removal comes last because the old element's parent is needed by the index-0 branch.
            self.Remove();
        }

        static void InsertSollUndIstTableStyle(string tableBaseStyle, WordprocessingDocument document)
        {
            var stylePart = document.MainDocumentPart.StyleDefinitionsPart;
            // The result is null when the styles part or its Styles element is missing, and true
            // when the id exists; both cases return early.
            var alreadyInserted = stylePart?.Styles?.ChildElements.OfType<Style>().Any(s => s.StyleId == SollUndIstTableStyleId);
            if (!alreadyInserted.HasValue || alreadyInserted.Value)
                return;

            // Conditional formatting for the first table row only: bold text and a D9D9D9 cell
            // fill set this row apart from the body.
            var firstRowAsHeadline = new TableStyleProperties
            {
                Type = TableStyleOverrideValues.FirstRow,
                RunPropertiesBaseStyle = new RunPropertiesBaseStyle { Bold = new Bold() },
                TableStyleConditionalFormattingTableProperties = new TableStyleConditionalFormattingTableProperties(),
                TableStyleConditionalFormattingTableCellProperties = new TableStyleConditionalFormattingTableCellProperties
                {
                    Shading = new Shading {
                        Val = ShadingPatternValues.Clear,
                        Color = "auto",
                        Fill = "D9D9D9"
                    }
                }
            };

            // Border Size is in eighths of a point under OOXML, so 4 gives half-point single lines
            // on all outer and inner edges.
            var topBorder = new TopBorder {Val = BorderValues.Single, Color = "auto", Size = 4, Space = 0};
            var leftBorder = new LeftBorder {Val = BorderValues.Single, Color = "auto", Size = 4, Space = 0};
            var bottomBorder = new BottomBorder {Val = BorderValues.Single, Color = "auto", Size = 4, Space = 0};
            var rightBorder = new RightBorder {Val = BorderValues.Single, Color = "auto", Size = 4, Space = 0};
            var insideHorizontalBorder = new InsideHorizontalBorder {Val = BorderValues.Single, Color = "auto", Size = 4, Space = 0};
            var insideVerticalBorder = new InsideVerticalBorder {Val = BorderValues.Single, Color = "auto", Size = 4, Space = 0};
            var tableBorders = new TableBorders
                {
                    TopBorder = topBorder, 
                    LeftBorder = leftBorder, 
                    BottomBorder = bottomBorder, 
                    RightBorder = rightBorder,
                    InsideHorizontalBorder = insideHorizontalBorder,
                    InsideVerticalBorder = insideVerticalBorder
                };

            // Dxa widths are twentieths of a point: 70 dxa is 3.5 pt of left and right padding per
            // cell.
            var defaultLeftMargin = new TableCellLeftMargin {Width = 70, Type = TableWidthValues.Dxa};
            var defaultRightMargin = new TableCellRightMargin {Width = 70, Type = TableWidthValues.Dxa};
            var defaultMargins = new TableCellMarginDefault(defaultLeftMargin, defaultRightMargin);

            // The constructor takes the first-row override as a child element; the property
            // initialisers then add the remaining style elements.
            var sollIstStyle = new Style(new []{firstRowAsHeadline})
            {
                Type = StyleValues.Table,
                StyleId = SollUndIstTableStyleId,
                BasedOn = new BasedOn {Val = tableBaseStyle},
                StyleName = new StyleName {Val = "Strategienavigator Soll-Ist Tabelle"},
                StyleParagraphProperties = new StyleParagraphProperties
                {
                    SpacingBetweenLines = new SpacingBetweenLines {After = "0", Line = "240", LineRule = LineSpacingRuleValues.Auto}
                },
                StyleTableProperties = new StyleTableProperties
                {
                    TableBorders = tableBorders,
                    TableIndentation = new TableIndentation {Width = 921, Type = TableWidthUnitValues.Dxa},
                    TableCellMarginDefault = defaultMargins
                },
                StyleTableCellProperties = new StyleTableCellProperties
                {
                    TableCellVerticalAlignment = new TableCellVerticalAlignment {Val = TableVerticalAlignmentValues.Center}
                }
            };
            stylePart?.Styles?.Append(sollIstStyle);
        }

        static void InsertRisikoTableStyle(string tableBaseStyle, WordprocessingDocument document)
        {
            var stylePart = document.MainDocumentPart.StyleDefinitionsPart;
            var alreadyInserted = stylePart?.Styles?.ChildElements.OfType<Style>().Any(s => s.StyleId == RelevanzSkalaTableStyleId);
            if (!alreadyInserted.HasValue || alreadyInserted.Value)
                return;

            // Header row override: bold text on a 006600 fill, which replaces the D9D9D9 fill the
            // whole style gives every cell below.
            var firstRowAsHeadline = new TableStyleProperties
            {
                Type = TableStyleOverrideValues.FirstRow,
                RunPropertiesBaseStyle = new RunPropertiesBaseStyle { Bold = new Bold() },
                TableStyleConditionalFormattingTableProperties = new TableStyleConditionalFormattingTableProperties(),
                TableStyleConditionalFormattingTableCellProperties = new TableStyleConditionalFormattingTableCellProperties
                {
                    Shading = WTable.GeneratePlaingShading("006600"),}};

            var risikoTableStyle = new Style(new[] { firstRowAsHeadline })
            {
                Type = StyleValues.Table,
                StyleId = RelevanzSkalaTableStyleId,
                BasedOn = new BasedOn {Val = tableBaseStyle},
                StyleName = new StyleName {Val = "Strategienavigator Relevanzskala Tabelle"},
                StyleParagraphProperties = new StyleParagraphProperties
                {
                    Justification = new Justification { Val = JustificationValues.Center },
                    SpacingBetweenLines = new SpacingBetweenLines { After = "0", Line = "240", LineRule = LineSpacingRuleValues.Auto }
                },
                StyleTableProperties = new StyleTableProperties
                {
                    TableIndentation = new TableIndentation { Width = 921, Type = TableWidthUnitValues.Dxa },
                    TableCellMarginDefault = new TableCellMarginDefault
                    {
                        TableCellLeftMargin = new TableCellLeftMargin { Width = 0, Type = TableWidthValues.Dxa },
                        TableCellRightMargin = new TableCellRightMargin { Width = 0, Type = TableWidthValues.Dxa }
                    },
                    TableCellSpacing = new TableCellSpacing { Type = TableWidthUnitValues.Dxa, Width = "30" }
                },
                StyleTableCellProperties = new StyleTableCellProperties
                {
                    TableCellVerticalAlignment = new TableCellVerticalAlignment { Val = TableVerticalAlignmentValues.Center },
                    Shading = WTable.GeneratePlaingShading("D9D9D9")
                }
            };

            stylePart?.Styles?.Append(risikoTableStyle);
        }

        private static void InsertRisikoSavingsTableStyle(string tableBaseStyle, WordprocessingDocument document)
        {
            var stylePart = document.MainDocumentPart.StyleDefinitionsPart;
            var alreadyInserted = stylePart?.Styles?.ChildElements.OfType<Style>().Any(s => s.StyleId == RiskSavingsTableStyleId);
            if (!alreadyInserted.HasValue || alreadyInserted.Value)
                return;

            // First-row override centres the header text, adds 120 twentieths of a point (6 pt)
            // below each paragraph and makes it bold.
            var firstRowAsHeadline = new TableStyleProperties
            {
                Type = TableStyleOverrideValues.FirstRow,
                StyleParagraphProperties = new StyleParagraphProperties
                {
                    Justification = new Justification { Val = JustificationValues.Center },
                    SpacingBetweenLines = new SpacingBetweenLines { After = "120", Line = "240", LineRule = LineSpacingRuleValues.Auto }
                },
                RunPropertiesBaseStyle = new RunPropertiesBaseStyle { Bold = new Bold() },
                TableStyleConditionalFormattingTableProperties = new TableStyleConditionalFormattingTableProperties(),
                TableStyleConditionalFormattingTableCellProperties = new TableStyleConditionalFormattingTableCellProperties()
            };

            // Despite its name, this override defines no borders; it only makes the last row bold.
            var thinBorderTableStyle = new TableStyleProperties
            {
                Type = TableStyleOverrideValues.LastRow,
                RunPropertiesBaseStyle = new RunPropertiesBaseStyle { Bold = new Bold() },
                TableStyleConditionalFormattingTableProperties = new TableStyleConditionalFormattingTableProperties(),
                TableStyleConditionalFormattingTableCellProperties = new TableStyleConditionalFormattingTableCellProperties()
            };

            var risikoSavingsTableStyle = new Style(new[] { firstRowAsHeadline, thinBorderTableStyle })
            {
                Type = StyleValues.Table,
                StyleId = RiskSavingsTableStyleId,
                BasedOn = new BasedOn {Val = tableBaseStyle},
                StyleName = new StyleName {Val = "Strategienavigator Risikoersparnis Tabelle"},
                StyleParagraphProperties = new StyleParagraphProperties
                {
                    KeepNext = new KeepNext {Val = true},
                    Justification = new Justification { Val = JustificationValues.Center },
                    SpacingBetweenLines = new SpacingBetweenLines { After = "0", Line = "240", LineRule = LineSpacingRuleValues.Auto }
                },
                StyleTableProperties = new StyleTableProperties {
                    TableBorders = new TableBorders
                    {
                        TopBorder = new TopBorder {Val = BorderValues.Single, Color = "auto", Size = 18, Space = 0},
                        LeftBorder = new LeftBorder {Val = BorderValues.Single, Color = "auto", Size = 18, Space = 0},
                        BottomBorder = new BottomBorder {Val = BorderValues.Single, Color = "auto", Size = 18, Space = 0},
                        RightBorder = new RightBorder {Val = BorderValues.Single, Color = "auto", Size = 18, Space = 0}
                    },
                }
            };
            stylePart?.Styles?.Append(risikoSavingsTableStyle);
        }

        static void InsertRisikoTitleStyle(WordprocessingDocument document)
        {
            var stylePart = document.MainDocumentPart.StyleDefinitionsPart;
            var alreadyInserted = stylePart?.Styles?.ChildElements.OfType<Style>().Any(s => s.StyleId == RisikoTitleStyleId);
            if (!alreadyInserted.HasValue || alreadyInserted.Value)
                return;

            // A paragraph style with no BasedOn, so its look comes only from the properties set
            // here and document defaults.
            var risikoTitleStyle = new Style
            {
                Type = StyleValues.Paragraph,
                StyleId = RisikoTitleStyleId,
                StyleName = new StyleName { Val = "Risikonavigator Risiko Überschrift" },
                StyleParagraphProperties = new StyleParagraphProperties
                {
                    Shading = WTable.GeneratePlaingShading("4682B4"),
                    SpacingBetweenLines = new SpacingBetweenLines { Before = "240", Line = "240", LineRule = LineSpacingRuleValues.Auto }
                },
                StyleRunProperties = new StyleRunProperties
                {
                    Bold = new Bold { },
                    Color = new Color { Val = "FFFFFF" },
                    RunFonts = new RunFonts { Ascii = "Arial", ComplexScript = "Arial", EastAsia = "Arial", HighAnsi = "Arial" },
                    FontSize = new FontSize { Val = "20" }
                }
            };

            stylePart?.Styles?.Append(risikoTitleStyle);
        }

        /// <summary>
        /// Lazy iterator: the style mapping is built when enumeration starts, and each placeholder
        /// is changed and yielded one at a time.
        /// </summary>
        static IEnumerable<Placeholder> ApplyGoverningHeadlineLevel(this IEnumerable<Placeholder> placeHolders, WordprocessingDocument document)
        {
            var headlineStyles = BuildHeadlineStyleMapping(document);

            foreach (var placeHolder in placeHolders)
            {
                // Climbs from the element to the last ancestor below Body, i.e. its top-level body
                // child; a placeholder in a table cell gives a Table here, so the cast fails.
                var assumedParagraph = placeHolder.Element.SelfAndAncestors().TakeWhile(e => !(e is Body)).ToArray().LastOrDefault() as Paragraph;
                if (assumedParagraph == null)
                {
                    // Placeholders not directly in body-level paragraphs, e.g. inside tables, get
                    // level 0.
                    placeHolder.GoverningHeadlineLevel = 0;
                    yield return placeHolder;
                    continue;
                }

                // Scans earlier paragraphs nearest-first and takes the level of the first one with
                // a headline style; FirstOrDefault yields 0 when none is found.
                placeHolder.GoverningHeadlineLevel = assumedParagraph.PreviousParagraphs()
                    .Select(p => p.ParagraphProperties?.ParagraphStyleId?.Val?.Value)
                    .Where(styleId => styleId != null && headlineStyles.ContainsKey(styleId))
                    .Select(styleId => headlineStyles[styleId])
                    .FirstOrDefault();

                yield return placeHolder;
            }
        }

        /// <summary>
        /// Walks back through sibling paragraphs only; tables and other non-paragraph siblings in
        /// between are skipped, so a headline above a table is still reached.
        /// </summary>
        static IEnumerable<Paragraph> PreviousParagraphs(this Paragraph paragraph)
        {
            var previous = paragraph.PreviousSibling<Paragraph>();
            while (previous != null)
            {
                yield return previous;
                previous = previous.PreviousSibling<Paragraph>();
            }
        }

        /// <summary>
        /// Table-of-contents entries repeat headline text inside hyperlinks; rejecting any
        /// paragraph containing a Hyperlink keeps such entries from matching as placeholders.
        /// </summary>
        static bool ExcludeTableOfContentsHits(Paragraph t)
        {
            return !t.Descendants<Hyperlink>().Any();
        }

        /// <summary>
        /// Inverse of LocateHeadlineStyles, keyed by style id, e.g. "berschrift2" to 2; returns
        /// null when there is no styles part or no Styles element.
        /// </summary>
        static Dictionary<string, int> BuildHeadlineStyleMapping(WordprocessingDocument document)
        {
            var styles = document.MainDocumentPart.StyleDefinitionsPart?.Styles;
            return styles?.Elements<Style>()
                .Where(s => s.StyleName.Val.Value.StartsWith(HeadingPrefix))
                .Select(s => Tuple.Create(s.StyleId.Value, ParseHeadlineLevel(s)))
                .Where(t => t.Item2.HasValue)
                .ToDictionary(t => t.Item1, t => t.Item2.Value);
        }

        private static int? ParseHeadlineLevel(Style s)
        {
            int result;
            // Callers filter on the prefix first, so Remove never runs past the string: "heading
            // 1" becomes " 1", trimmed to "1", giving 1; "headings" leaves "s" and yields null.
            if (int.TryParse(s.StyleName.Val.Value.Remove(0, HeadingPrefix.Length).Trim(), out result))
                return result;
            return null;
        }

        /// <summary>
        /// Yields the element first, then its parent, grandparent and so on up to the root, so
        /// callers can stop at any level with TakeWhile.
        /// </summary>
        static IEnumerable<OpenXmlElement> SelfAndAncestors(this OpenXmlElement element)
        {
            yield return element;
            foreach (var element2 in element.Ancestors())
                yield return element2;
        }
    }
}
