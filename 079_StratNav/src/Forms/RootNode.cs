using Evdavik.Nodes;

namespace StratNav.Forms
{
    /// <summary>
    /// The tree's single root when the configuration has no Application setup (TreeBuilder): the
    /// navigation page, named after the program.
    /// </summary>
    public class RootNode : NavigatorNode
    {
        public RootNode() : base()
        {
            Text = NavBase.Program.AppName;
        }
    }
}
