// The rest of Program: the members the C# half binds or calls, adapted to the NavigationGovernor events.
using System;
using System.Windows.Forms;
using Evdavik;
using Evdavik.BasicApp;
using Evdavik.Commands;
using Evdavik.Commands.FavHistNav;
using Evdavik.Nodes;

namespace NavBase
{
    public partial class Program
    {
        /// <summary>
        /// Reports the command's exception through the central error handler, then sets handled on
        /// the arguments.
        /// </summary>
        protected void OnCommandException(CommandAgent.CommandExceptionArgs args)
        {
            Central.Instance.Get(Sole.ErrorHandler).ReportError(args.ex);
            args.handled = true;
        }

        /// <summary>
        /// Puts the current node's copy data object on the clipboard. With no current node, or a
        /// null data object, the clipboard is left as it was. Errors are reported, not thrown.
        /// </summary>
        protected void CmdEditCopy()
        {
            try
            {
                BeginWaitCursor();
                var dob = CurrentNode?.GetCopyDataObject();
                if (dob != null) Clipboard.SetDataObject(dob);
            }
            catch (Exception ex)
            {
                Central.Instance.Get(Sole.ErrorHandler).ReportError(ex);
            }
            finally
            {
                // This is in finally so the wait cursor is ended even when the copy fails.
                EndWaitCursor();
            }
        }

        /// <summary>Nothing to do before a move: leaving is vetted by FormNode.CanLeave (which saves).</summary>
        protected void OnBeforeNavigation(NavigationEventArgs args)
        {
        }

        /// <summary>Shows the new node: details page, heading, command states, then its form.</summary>
        protected void OnAfterNavigation(NavigationEventArgs args)
        {
            var fn = args.NewTarget as FormNode;
            try
            {
                BeginWaitCursor();
                // This runs before the null check, so a target that is not a FormNode sets the
                // details page's current node to null.
                if (details != null) details.current = fn;
                if (fn != null)
                {
                    heading?.Updateheading(fn, CurrentDocument);
                    UpdateCommands(fn);
                    fn.ToForm();
                }
            }
            catch (Exception ex)
            {
                HideSplash();
                Central.Instance.Get(Sole.ErrorHandler).ReportError(ex);
            }
            finally
            {
                EndWaitCursor();
            }
        }

        public void DoBuildTree()
        {
            // Clear sits outside the try, so a failure here is thrown to the caller. Build errors
            // are reported, and the navigator stays cleared.
            Central.Instance.Get(NavigatorKey).Clear();
            try
            {
                // Without a tree builder nothing is built, but the frame window's resolver update
                // still runs.
                Treebuilder?.BuildTree(TreeView, NodeResolver, CurrentDocument);
                (MainWindow as PagedFrameWindow)?.NodeResolverUpdate();
            }
            catch (Exception ex)
            {
                Central.Instance.Get(Sole.ErrorHandler).ReportError(ex);
            }
        }
    }
}
