/*
 * Builds the symbolic description items that render valuation formulas and declare the inputs and
 * outputs of calculation workflows. Creating the UWDescription instance fills a set of shared
 * static items, and each item pairs a lookup name with an outer symbol and an optional inner
 * definition. DescriptionItem renders those parts, or a supplied value when one exists under its
 * name. WorkflowDescription also registers itself as the output of its workflow and can pass that
 * workflow to a larger one through IMill. WrapMath embeds another parameter's formula in a format
 * pattern.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Evdavik.Sim;
using Evdavik.Destiny;
using Evdavik.DropZone;
using Evdavik.Aggr;
// using norlebex.Risiko;
using Investigator;

namespace norlebex.UWert
{

    public class UWDescription
    {
        /// <summary>
        /// Creating this instance during type initialization runs Initalize, so the static items
        /// below are filled before they are first read. Every further instance assigns all of them
        /// again.
        /// </summary>
        public static readonly UWDescription Instance = new UWDescription();

        /// <summary>
        /// Keys compare case-insensitively under the invariant culture.
        /// </summary>
        Dictionary<string, DescriptionItem> Items = new Dictionary<string, DescriptionItem>(StringComparer.InvariantCultureIgnoreCase);

        public static DescriptionItem rlz;
        public static DescriptionItem RRM;
        public static WorkflowDescription RM;
        public static DescriptionItem DevMR;
        public static DescriptionItem RenditeMarktportfolio;


        public static DescriptionItem zahlung;
        public static DescriptionItem fkzinsen;
        public static DescriptionItem eigenkapitalkosten;
        public static DescriptionItem steuersatz;
        public static DescriptionItem steuersatz0;
        public static DescriptionItem steuersatz0b;

        public static DescriptionItem PslSteuer;

        public static WorkflowDescription ergebnisbezug;
        public static DescriptionItem Niveau;
        public static WorkflowDescription risikomass;

        public static DescriptionItem SAF1;
        public static DescriptionItem SAF2;
        public static DescriptionItem SAF3;
        public static DescriptionItem Sicherheitsabschlag;
        public static DescriptionItem Diversifikationsfaktor;

        public UWDescription()
        {
            Initalize();
        }

        public void Initalize()
        {
            // Plain symbols: each is built on its own new workflow, in which it becomes the
            // output, and its symbol is built by Sequences.Index.
            rlz = new WorkflowDescription("rlz", new Workflow(), Evdavik.TimeSeries.Sequences.Index("r", "f"), null);
            DevMR = new WorkflowDescription("DevMR", new Workflow(), Evdavik.TimeSeries.Sequences.Index("<symbol>sigma</symbol>", "M"), null);
            RenditeMarktportfolio = new WorkflowDescription("RenditeMarktportfolio", new Workflow(), Evdavik.TimeSeries.Sequences.Index("<symbol>mu</symbol>", "M"), null);

            Niveau = new WorkflowDescription("Niveau", new Workflow(), "<symbol>alpha</symbol>", null);
            SAF1 = new WorkflowDescription("SAF1", new Workflow(), Evdavik.TimeSeries.Sequences.Index("SAF", "1"), null);
            SAF2 = new WorkflowDescription("SAF2", new Workflow(), Evdavik.TimeSeries.Sequences.Index("SAF", "2"), null);
            SAF3 = new WorkflowDescription("SAF3", new Workflow(), Evdavik.TimeSeries.Sequences.Index("SAF", "3"), null);
            Sicherheitsabschlag = new WorkflowDescription("Sicherheitsabschlag", new Workflow(), "Sicherheitsabschlag", null);

            // DevMR and RenditeMarktportfolio must be built before this workflow, because they
            // become its inputs. The RM constructor checks those inputs when it sets its source,
            // and RM's inner text is assembled from their outer symbols.
            Workflow wRM = new Workflow();
            wRM.AddInput(DevMR);
            wRM.AddInput(RenditeMarktportfolio);
            // ExternExpression|OuterFunction makes Description return only the outer symbol, so
            // the inner text reads N(<outer of RenditeMarktportfolio>,<outer of DevMR>).
            RM = new WorkflowDescription("Marktportfolio", wRM, Evdavik.TimeSeries.Sequences.Index("<tilde>r</tilde>", "M"), "N("+RenditeMarktportfolio.Description(DescriptionType.ExternExpression | DescriptionType.OuterFunction) + "," + DevMR.Description(DescriptionType.ExternExpression | DescriptionType.OuterFunction) + ")");
            // The three-argument constructor makes RRM Independent with outer text only, and that
            // text wraps RM's outer symbol in R(...), so this line must follow RM.
            RRM = new DescriptionItem("RRM", typeof(double), "R(" + RM.Description(DescriptionType.ExternExpression | DescriptionType.OuterFunction) + ")");

            // The fourth argument is stored as inner, and this constructor marks the item
            // Dependent.
            fkzinsen = new DescriptionItem("fkzinsen", typeof(double), Evdavik.TimeSeries.Sequences.Index("k", "FK"), "fremdkapitalzins");
            eigenkapitalkosten = new DescriptionItem("eigenkapitalkosten", typeof(double), Evdavik.TimeSeries.Sequences.Index("k", "EK"), "eigenkapitalkosten");
            // The two-argument form gets a new workflow, no inner text and the double data type.
            steuersatz = new WorkflowDescription("steuersatz", "s");
            steuersatz0 = new WorkflowDescription("steuersatz0", Evdavik.TimeSeries.Sequences.Index("s", "0"));
            steuersatz0b = new WorkflowDescription("steuersatz0b", Evdavik.TimeSeries.Sequences.Index("s", "0b"));

            PslSteuer = new WorkflowDescription("PslSteuer", Evdavik.TimeSeries.Sequences.Index("s", "p"));

            // This item is string-typed, so Formula reads its supplied value through the string
            // indexer and shows it through Label, which turns the stored string into a position
            // label.
            ergebnisbezug = new WorkflowDescription("ergebnisbezug", new Workflow(), "Ergebnisbezug", null, typeof(string))
            {
                Label = x => CulturePositionLabel.GetLabel((string) x)
            };

            risikomass = new WorkflowDescription("Risikomass", new Workflow(), "R", null,typeof(string));

            // Group and rangeofvalues are set after construction; the allowed values are the
            // members of the non-empty Bemessungsgrundlage positions.
            zahlung = new WorkflowDescription("Zahlung", new Workflow(), "<tilde>Z</tilde>", null) { 
                Group = "Result",
                rangeofvalues = Bemessungsgrundlage.NonEmptyPositionen.Select(x=>x.member).ToArray()
            };

            Diversifikationsfaktor = new WorkflowDescription("Diversifikationsfaktor", new Workflow(), "d", null);
        }
    }

    /// <summary>
    /// A Requirement that renders as text: its outer symbol, its inner definition or its name. The
    /// three-argument constructor marks it Independent and the four-argument one marks it
    /// Dependent.
    /// </summary>
    public class DescriptionItem : Requirement, IDescription, IMath
    {
        public string outer;
        public string inner;
        public string supplykey;

        public DescriptionItem(string name, Type dataType, string outer) : base(name, dataType, ExpectedSource.Independent)
        {
            this.outer = outer;
        }

        public DescriptionItem(string name, Type dataType, string outer, string inner) : base(name, dataType, ExpectedSource.Dependent)
        {
            this.outer = outer;
            this.inner = inner;
        }

        /// <summary>
        /// With ExternExpression set, joins whichever of outer and inner the flags select with "=".
        /// Both flags give "outer=inner", only OuterFunction gives outer alone, and neither gives
        /// an empty string. Without ExternExpression the name is returned.
        /// </summary>
        public string Description(DescriptionType type)
        {
            if( type.HasFlag( DescriptionType.ExternExpression))
            {
                List<string> items = new List<string>();
                if (type.HasFlag(DescriptionType.OuterFunction)) items.Add(outer);
                if (type.HasFlag(DescriptionType.InnerFunction)) items.Add(inner);
                return string.Join("=", items.ToArray());
            }

            return name;
        }


        void IDescription.Description(DescriptionType type, List<string> content)
        {
            content.Add(Description(type));
        }

        /// <summary>
        /// When a definition equation is requested and the supplies hold a value under this name,
        /// the value's text replaces the symbol; otherwise it falls back to Description.
        /// </summary>
        public virtual string Formula(DescriptionType type, NamedMathParameters param, Supplys supplys)
        {
            if (type.HasFlag(DescriptionType.DefinitionEquation) && supplys.ContainsKey(name)) return supplys[name].ToString();
            return Description(type);
        }

    }

    /// <summary>
    /// A description item bound to a workflow in which it is the output. As an IMill it lets a
    /// larger workflow take over that workflow's inputs and outputs.
    /// </summary>
    public class WorkflowDescription : DescriptionItem, IMill
    {
        Workflow m_workflow;

        public Func<object, string> Label;

        public WorkflowDescription(string name, string outer) : this(name, new Workflow(), outer, null) 
        {
        }

        public WorkflowDescription(string name, Workflow workflow, string outer, string inner) : base(name, typeof(double), outer, inner)
        {
            this.m_workflow = workflow;
            // The item registers itself as output before source is computed. Source becomes
            // Dependent only when the passed workflow already has inputs, which overrides what the
            // base constructor set.
            workflow.AddOutput(this);
            source = (workflow.Inputs.Any()) ? ExpectedSource.Dependent : ExpectedSource.Independent;

        }

        public WorkflowDescription(string name, Workflow workflow, string outer, string inner, Type datatype) : base(name, datatype, outer, inner)
        {
            this.m_workflow = workflow;
            workflow.AddOutput(this);
            source = (workflow.Inputs.Any()) ? ExpectedSource.Dependent : ExpectedSource.Independent;

        }

        string IMill.Name
        {
            get
            {
                return name;
            }
            set
            {
                // The mill name is the requirement name and cannot be changed through the
                // interface.
                throw new NotSupportedException();
            }
        }

        void IMill.GetWorkflow(Workflow w, Supplys supply)
        {
            // Copies this workflow's inputs and outputs into w, then adds to w, as mills, those
            // inputs that are themselves mills.
            foreach (Requirement input in m_workflow.Inputs) w.AddInput(input);
            foreach (Requirement output in m_workflow.Outputs) w.AddOutput(output);
            foreach (Requirement input in m_workflow.Inputs)
                if (input is IMill) w.AddMill(input as IMill);
        }

        public override string Formula(DescriptionType type, NamedMathParameters param, Supplys supplys)
        {
            if (type.HasFlag(DescriptionType.DefinitionEquation) && supplys.ContainsKey(name))
            {
                object value;

                // Picks the supplies indexer overload by DataType; the overload is selected by the
                // type of the first argument. Any other data type throws NotSupportedException.
                switch (Type.GetTypeCode(DataType))
                {
                    case TypeCode.Double: value = supplys[name]; break;
                    case TypeCode.String: value = supplys[string.Empty, name]; break;
                    case TypeCode.Boolean: value = supplys[true, name]; break;
                    case TypeCode.Int32: value = supplys[0, name]; break;
                    default: throw new NotSupportedException();
                }
                // Without a Label, the value's own ToString is shown.
                if (Label == null) return value.ToString();
                return Label(value);
            }
            return Description(type);
        }
    }

    /// <summary>
    /// Renders another parameter's formula inside a format pattern. For example, with wrap "-{0}"
    /// and key "x", the result is "-" followed by the formula of param["x"].
    /// </summary>
    public class WrapMath : IMath
    {
        string m_key;
        string m_wrap;
        public WrapMath(string key, string wrap)
        {
            m_key = key;
            m_wrap = wrap;
        }

        string IMath.Formula(DescriptionType type, NamedMathParameters param, Supplys supplys)
        {
            return string.Format(m_wrap, param[m_key].Formula(type, param, supplys));
        }
    }

}
