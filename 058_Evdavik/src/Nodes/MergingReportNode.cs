/*
 * Builds one report by merging the reports of this node's direct child nodes, calling each child's
 * GetReport by late binding, and hands the result to ReportCreated subscribers through SendReport.
 */
using Microsoft.VisualBasic.CompilerServices;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Render;

namespace Evdavik.Nodes
{
    [NodeAttribute("MergingReportviewer", "MergingReportviewer", Category = "Generic")]
    public class MergingReportNode : PrintableRenderedNode
    {
        public MergingReportNode() : base()
        {
        }

        public override Report GetReport(ParagraphCreationArguments args)
        {
            var rval = new Report();
            // When args.Printing is true the loop is skipped, and an empty Report is sent and
            // returned.
            if (!args.Printing)
                foreach (object child in this.Nodes)
                {
                    object[] argv = new object[] { args };
                    bool[] copyBack = new bool[] { true };
                    var result = NewLateBinding.LateGet(child, null, "GetReport", argv, null, null, copyBack);
                    // If the late-bound call leaves copyBack[0] set, the possibly replaced
                    // argument is converted back and passed on to the next child.
                    if (copyBack[0]) args = (ParagraphCreationArguments)Microsoft.VisualBasic.CompilerServices.Conversions.ChangeType(argv[0], typeof(ParagraphCreationArguments));
                    var val = result;
                    if (val != null) rval.Append((Report)val);
                }
            return SendReport(rval);
        }

        public override void SetData(Paragraph ri)
        {
        }
    }
}
