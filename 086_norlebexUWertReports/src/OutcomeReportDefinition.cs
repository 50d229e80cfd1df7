/*
 * Report definitions collect rendering lines; each line binds an id from the OutcomeDefinitions
 * registry to a SequelOutcome that holds the value and any supporting values. A line must be
 * constructed with a registered id, filled with Set, and then rendered with FillRow, which appends
 * label, symbol and value cells to a table row. OutcomeLine4 adds a description cell after these
 * three. Errors raised while building a cell are reported through the central error handler, and
 * an empty cell takes its place so the row keeps its columns.
 */
using Evdavik.TimeSeries; // XmlDocFlowParser
using Evdavik;
using Evdavik.Aggr;
using Evdavik.Elements.Table;
using Evdavik.Formatting;
using Evdavik.Services;
using System;
using System.Collections.Generic;
using System.Drawing;

namespace norlebex.UWert.Reports
{
    public abstract class OutcomeReportDefinition
    {
        /// <summary>
        /// Lines stay in the order they were added, which is the order they appear in the report.
        /// </summary>
        public readonly List<IOutcomeLine> lines;
        public string context;

        public OutcomeReportDefinition()
        {
            lines = new List<IOutcomeLine>();
        }
        public void Add(IOutcomeLine line)
        {
            this.lines.Add(line);
        }
        /// <summary>
        /// The OutcomeLine constructor throws for an unregistered key before anything is appended,
        /// so a failed call leaves the list unchanged.
        /// </summary>
        public void Add(string key, object value, params object[] more)
        {
            OutcomeLine line = new OutcomeLine(key);
            line.Set(value, more);
            this.lines.Add(line);
        }
        /// <summary>
        /// The description text becomes a fourth cell that OutcomeLine4 always parses as a formula.
        /// </summary>
        public void AddDescription(string key, string description, object value, params object[] more)
        {
            OutcomeLine4 line = new OutcomeLine4(key);
            line.description = description;
            line.Set(value, more);
            this.lines.Add(line);
        }
    }
    public class OutcomeLine:IOutcomeLine
    {
        public readonly OutcomeCharacteristics characteristics;
        public readonly SequelOutcome outcome;
        public OutcomeLine(string id)
        {
            // TryGetValue uses the registry's case-insensitive comparer; an unknown id stops
            // construction with an ArgumentException that names the id.
            if (!OutcomeDefinitions.Instance.outcome.TryGetValue(id, out characteristics)) throw new ArgumentException(string.Format("Line Characteristic {0} not found",id));
            outcome = new SequelOutcome() { id = id };
        }
        public void Set(object value, params object[] more)
        {
            outcome.Set(value, more);
        }

        /// <summary>
        /// The three cells are added in a fixed order: label, symbol, value. The label and symbol
        /// are left-aligned and the value is right-aligned.
        /// </summary>
        public virtual void FillRow(TableRow row, XmlDocFlowParser parser, INumberFormat<double> currencyformat)
        {
            AddCell(row, parser, characteristics.flabel, characteristics.label, characteristics.flags.HasFlag(OutcomeFlags.labelformula), characteristics.flags.HasFlag(OutcomeFlags.labelformat)).align = ContentAlignment.MiddleLeft;
            AddCell(row, parser, characteristics.fsymbol, characteristics.symbol, characteristics.flags.HasFlag(OutcomeFlags.symbolformula), characteristics.flags.HasFlag(OutcomeFlags.symbolformat)).align = ContentAlignment.MiddleLeft;
            
            string value = null;

            // Formatting precedence is as follows. An explicit format string wins for any
            // IFormattable value; for example, 0.0734 with "0.0%" gives "7.3%". A double without a
            // format string then uses the named style, and anything else uses ToString.
            if (outcome.value is IFormattable)
            {
                if(!string.IsNullOrEmpty(characteristics.formatstring))
                {
                    // A null provider means the current culture supplies the decimal separator and
                    // the percent symbol.
                    value = ((IFormattable)outcome.value).ToString(characteristics.formatstring, null);
                }
                else
                {
                    if (outcome.value is double)
                    {
                        double v = (double)outcome.value;

                        INumberFormat<double> iformat = null;
                        switch (characteristics.formatname)
                        {
                            case numberstyle.currency:
                                iformat = currencyformat;
                                break;
                            case numberstyle.percent:
                                iformat = teldarel.common.currency.percentoneoptionaldigit;
                                break;
                            case numberstyle.multiple:
                                iformat = teldarel.common.currency.unitless;
                                break;
                        }
                        value = iformat.Format(v, false);
                    }
                    else
                    {
                        value = outcome.value?.ToString();
                    }
                }
            }
            else
            {
                value = outcome.value?.ToString();
            }
            // The formatted text is only the fallback; an fvalue callback, if set, replaces it.
            AddCell(row, parser, characteristics.fvalue, value, characteristics.flags.HasFlag(OutcomeFlags.valueformula), characteristics.flags.HasFlag(OutcomeFlags.valueformat)).align = ContentAlignment.MiddleRight;
        }

        /// <summary>
        /// A callback takes priority over the fixed text, and in that case bFormat is ignored.
        /// Without a callback, non-empty text is first filled from the supporting values when
        /// bFormat is set, then parsed as a formula when bFormula is set.
        /// </summary>
        protected TableCell AddCell(TableRow row, XmlDocFlowParser parser, Func<SequelOutcome, string> ftext, string text, bool bFormula, bool bFormat)
        {
            try
            {
                if(ftext!=null)
                {
                    text = ftext(outcome);
                    if (bFormula)
                    {
                        return row.AddCell(new FormulaCell(parser.Parse(text)));
                    }
                    else
                    {
                        return row.AddCell(text);
                    }
                }


                if(!string.IsNullOrEmpty(text))
                {
                    if (bFormat)
                    {
                        // supportingvalues is passed as the argument array, so {0} takes its first
                        // element.
                        text = string.Format(text, this.outcome.supportingvalues);
                    }
                    if (bFormula)
                    {
                        return row.AddCell(new FormulaCell(parser.Parse(text)));
                    }
                    else
                    {
                        return row.AddCell(text);
                    }                    
                }
                return row.AddCell(string.Empty);
            }
            catch(Exception ex)
            {
                _CentralServices.ErrorHandler(Central.Instance).ReportError(new Exception(string.Format("Error in line {0}",this.outcome.id), ex));
                return row.AddCell(string.Empty);
            }
        }
    }
 
    public class OutcomeLine4:OutcomeLine
    {
        public string description { get; set; }
        public OutcomeLine4(string id) : base(id)
        {

        }
        /// <summary>
        /// The description cell is always treated as a formula. A null or empty description yields
        /// an empty cell, so each row has four cells.
        /// </summary>
        public override void FillRow(TableRow row, XmlDocFlowParser parser, INumberFormat<double> format)
        {
            base.FillRow(row, parser, format);
            AddCell(row, parser, null, this.description, true, false).LeftPadding = 6;
        }
    }
    
}
