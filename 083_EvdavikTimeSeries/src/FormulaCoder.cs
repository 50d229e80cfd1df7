/*
 * Collects equations as formula strings keyed by "<rfid>_<name>". Declare splits "@X=code" at the
 * first "=" and passes both sides to Equation, which rewrites the code in three steps. First,
 * ReplaceParam substitutes each "$name" parameter; next, a standalone "@t" becomes PeriodVariable;
 * finally, every remaining "@" becomes the rfid prefix. RFArg, Def and Process are read during
 * these steps, so they must be set before calling Declare or Equation. Results accumulate in
 * Variables across calls.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text.RegularExpressions;
using Evdavik.Algebra;

namespace Evdavik.TimeSeries
{
    public class FormulaCoder
    {
        private Dictionary<string, string> m_variables;

        public const string PeriodVariable = "__t_";

        public IDictionary<string, string> Variables => m_variables;

        public RFProcessArg RFArg { get; set; }

        public ITSDef Def { get; set; }

        public RFProcess Process {get; set; }
        
        public FormulaCoder()
        {
            m_variables = new Dictionary<string, string>();
        }

        /// <summary>
        /// uses something like "@R=@Y" format. 
        /// </summary>
        public void Declare(string equation)
        {
            int pos = equation.IndexOf("=");
            if (pos < 0)
                throw new FormatException("Declare requires a format like @X= @y+1");
            Equation(equation.Substring(0, pos).Trim(), equation.Substring(pos + 1).Trim());
        }

        /// <summary>
        /// generates
        /// </summary>
        public void Equation(string variablename, string code)
        {
            // A leading '#' redefines an already declared variable. Its stored code is taken out
            // of the dictionary and inlined for each "@name" in the new code; the lookahead keeps
            // "@X" from matching inside "@XY". For example, if A_X holds "A_Y", then
            // Equation("#X", "@X*2") stores "A_Y*2" under A_X. If the variable was never declared,
            // the lookup throws KeyNotFoundException.
            if (variablename[0] == '#')
            {
                string name = variablename.Substring(1);
                string longName = RFArg.rfid + "_" + name;
                string tmp = m_variables[longName];
                m_variables.Remove(longName);
                code = Regex.Replace(code, "@" + Regex.Escape(name) + @"(?!\w)", m => tmp);
            }
            else if (variablename[0] != '@')
                throw new InvalidOperationException("invalid variable name " + variablename);

            int dollar;
            // Every ReplaceParam call removes the '$' it was given, so this loop ends once no '$'
            // is left.
            while ((dollar = code.IndexOf('$')) >= 0)
                code = ReplaceParam(dollar, code);
            // This runs before the '@' prefixing; otherwise "@t" would become "<rfid>_t". Only
            // "@t" followed by the end of the code or by a character other than a letter, digit or
            // '_' is replaced. So "@t-1" becomes "__t_-1", while "@total" is left alone.
            int ix = 0;
            while ((ix = code.IndexOf("@t", ix)) >= 0)
            {
                int ix2 = ix + 2;
                if (ix2 == code.Length ||
                    ix2 < code.Length &&
                    !Char.IsLetterOrDigit(code[ix2])
                    && code[ix2] != '_')
                {
                    code = code.Substring(0, ix) + PeriodVariable + code.Substring(ix2);
                }

                ix++;
            }

            // For example, with rfid "A", "@R[-1]*(1+@Y)" becomes "A_R[-1]*(1+A_Y)".
            code = code.Replace("@", RFArg.rfid + "_");
            // Dictionary.Add throws ArgumentException if the same name is declared twice; this is
            // why the '#' branch removes the old entry first.
            m_variables.Add(String.Format("{0}_{1}", RFArg.rfid, variablename.Substring(1)), code);
        }

        protected int FindWord(string code, int start)
        {
            for (int i = start; i < code.Length; i++)
                if (!char.IsLetterOrDigit(code[i]) && code[i] != '_')
                    return i - start;
            return code.Length - start;
        }

        protected string ReplaceParam(int dollar, string code)
        {
            // Length of the run of letters, digits and '_' after the '$'. In "$Faktor)" this is 6.
            var length = FindWord(code, dollar + 1);

            string p = code.Substring(dollar + 1, length);
            object xp = null;
            switch (p)
            {
                case "t":
                    xp = "year";
                    break;
                case "min":
                    // When the definition has no bound, xp stays null and the name falls through
                    // to the parameter lookup below.
                    xp = Def.MinValue?.ToString(NumberFormatInfo.InvariantInfo);
                    break;
                case "max":
                    xp = Def.MaxValue?.ToString(NumberFormatInfo.InvariantInfo);
                    break;
            }

            p = RFProcessArg.ExternalParameterName(p);
            if (xp == null)
            {
                var i = Process.Parameters[p];
                if (i == null)
                    throw new InvalidProgramException($"parameter {p} in {Process} does not exist");
                // Permanent numbers and booleans are inlined as constants, and strings are inlined
                // in double quotes. Cabinet and Yearly parameters instead have their '$' turned
                // into '@'. That reference then gets the rfid prefix in Equation, just like a
                // variable.
                if (i.periodicity == ParamPeriodicity.Permanent)
                    switch (i.paramtype)
                    {
                        case ParamType.Double:
                        case ParamType.Bool:
                            xp = RFArg.param[p, i.paramtype];
                            break;
                        case ParamType.Cabinet:
                            return code.Substring(0, dollar) + "@" + code.Substring(dollar + 1);
                        case ParamType.String:
                            xp = $"\"{RFArg.param[p, i.paramtype]}\"";
                            break;
                    }
                else if (i.periodicity == ParamPeriodicity.Yearly)
                    return code.Substring(0, dollar) + "@" + code.Substring(dollar + 1);
                else
                    throw new NotSupportedException($"Custom Periodicty is not support on parameter {p} in {Process.ID}");
            }

            // The value is spliced in with a space on each side. For example, "1+$min" with a
            // minimum of 0.5 becomes "1+ 0.5 ".
            return string.Format(CultureInfo.InvariantCulture, "{0} {1} {2}", code.Substring(0, dollar), xp, code.Substring(dollar + 1 + length));
        }

    }
}
