// Stand-in for the StratNav program (079_StratNav Program.Main) as the target of
// the remote control: a PagedFrameWindow with a navigator and a node tree (root "Risiken" with
// the children named as arguments), registered with 056's RemoteListener.Setup, which opens the
// IPC channel named by the -r<port> switch. "open <file>" adds a node named after the file.
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Evdavik;
using Evdavik.BasicApp;
using Evdavik.Commands.FavHistNav;
using Evdavik.Documents;
using Evdavik.GlobalRes;
using Evdavik.Intern;
using Evdavik.Nodes;

namespace RemoteHost
{
    static class Program
    {
        [STAThread]
        static void Main(string[] args)
        {
            var c = Central.Instance;
            c.SetInformation(new StandaloneServiceInformation<IDocumentInformation>(Only.CurrentDocumentInformation, () => new CurrentDocument()));
            c.Set(Sole.Translator, (ILocalizeString)new LocalizedStrings { MissingKey = LocalizedStrings.MissingKeyMode.ReturnKey });

            var mw = new PagedFrameWindow();
            mw.Navigator = new NavigationGovernor();
            var root = new FormNode("Risiken", 0, null) { NodeName = "Risiken" };
            foreach (var name in args.Where(a => !a.StartsWith("-")))
                root.Nodes.Add(new FormNode(name, 0, null) { NodeName = name });
            mw.TreeView1.Nodes.Add(root);
            RemoteControl.RemoteListener.Setup(mw, file =>
            {
                var name = Path.GetFileNameWithoutExtension(file);
                root.Nodes.Add(new FormNode(name, 0, null) { NodeName = name });
            });
            Application.Run(mw);
        }
    }
}
