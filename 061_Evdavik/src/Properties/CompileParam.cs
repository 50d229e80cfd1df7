using Evdavik.Algebra;
using Evdavik.Algebra.Variables;
using Evdavik.Collections;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Evdavik.Properties
{
    /// <summary>
    /// Message für den Compiler
    /// </summary>
    public class CompileParam
    {
        /// <summary>
        /// Inhalt für die Berechnung
        /// </summary>
        public ExpressionParser ep;

        /// <summary>
        /// Fehlermeldungen
        /// </summary>
        public readonly List<String> errors;

        /// <summary>
        /// Zu verwendende Variablen
        /// </summary>
        public readonly Dictionary<String, Object> Params;

        /// <summary>
        /// Template für Kompilierung
        /// </summary>
        public readonly IReadonlyTemplate template;

        /// <summary>
        /// Variable für Kompilierung
        /// </summary>
        public readonly IEnumerable<IVariable> variables;

        /// <summary>
        /// Wenn Lambda gewünscht wird, muss dies gesetzt werden. Diesess Feature soll in Save Mode eingesetzt werden
        /// </summary>
        public bool CompileToLambda { get; set; }

        /// <summary>
        /// Erzeugt eine Instanz der Klasse "CompileParam"
        /// </summary>
        /// <param name="variables">Variablen für den Compiler</param>
        /// <param name="errors">Liste der Fehler, negativ Rückmeldung</param>
        /// <param name="template">Template für den Compiler</param>
        /// <param name="constparam">Konstante Parameter für den Compiler, Parameter müssen angegeben werden, sonst FehlerMeldung</param>
        public CompileParam(IEnumerable<IVariable> variables, List<String> errors, IReadonlyTemplate template, Dictionary<String, Object> constparam = null)
        {
            // Copied to an array, so later changes to the source sequence do not reach the
            // compiler. A null sequence throws here.
            this.variables = variables.ToArray();
            // A null error list is replaced, so errors can always be added.
            this.errors = errors ?? new List<string>();
            this.template = template;
            Params = constparam;
        }

        /// <summary>
        /// Gibt den Typnamen für die Kompilierung, für einen eigenen Codecompiler zurück
        /// </summary>
        public static string CodeTypeName(Type t)
        {
            // Types in the System namespace use their short name, for example Double. All others
            // use the full name.
            if (t.Namespace == "System")
                return t.Name;
            else
                return t.FullName;
        }
    }
}
