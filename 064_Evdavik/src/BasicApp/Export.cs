using Evdavik.Documents;
using Evdavik.Nodes;
using Evdavik.Reporting;
using Evdavik.NavBase.Binding;
using ICSharpCode.SharpZipLib.Zip;
using Evdavik.NavBase;

namespace Evdavik.BasicApp
{
    /// <summary>
    /// Only stores the program it is given.
    /// </summary>
    public class Export
    {
        private readonly NavBase.Program program;

        public Export(NavBase.Program program)
        {
            this.program = program;
        }
    }
}
