/*
 * Builds tree nodes and image lists from app markup. CreateNode looks up the node type in the
 * loaded modules' catalogue, creates an instance through its parameterless constructor by
 * reflection, and returns it as a TreeNode. Lookup and construction failures are reported to
 * errorHandler, and null is returned instead of an exception being thrown.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using Evdavik.AppComposition.Markup;

namespace Evdavik.Services
{
    /// <summary>
    /// Extensions to create Controls from markup
    /// </summary>
    public static class AppSetupExtension
    {
        public static TreeNode CreateNode(this AppNode node, IErrorHandler errorHandler)
        {
            string nodeType = node.NodeType;
            var loaded = Central.Instance.Get<AppComposition.Modules.ILoadedModules>(AppSetup.LoadedModules);
            AppEnum descRaw;
            if (loaded.NodeKatalog.TryGetValue(nodeType, out descRaw))
            {
                if (descRaw != null)
                {
                    // creating of Control
                    var ctor = descRaw.type.GetConstructor(System.Type.EmptyTypes);
                    // The type must also expose a public instance method named control, though it
                    // is only checked for here, not called.
                    var control = descRaw.type.GetMethod("control", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public);
                    if (ctor != null && control != null)
                    {
                        try
                        {
                            var instance = ctor.Invoke(null);

                            if (instance != null)
                            {
                                // Invoked with the key Hidden; any non-null result hides the node,
                                // so null is returned with no error reported.
                                var msi = descRaw.type.GetMethod("get_Attribute", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public);
                                if(msi!=null)
                                {
                                    var att = msi.Invoke(instance, new object[] { "Hidden" });
                                    if (att != null)
                                        return null;
                                }
                                // An instance that is not a TreeNode also yields null, without an
                                // error report.
                                return instance as TreeNode;
                            }
                        }
                        catch (Exception ex)
                        {
                            // Covers exceptions from the constructor or the attribute lookup;
                            // reflection wraps exceptions thrown inside invoked code in
                            // TargetInvocationException, which becomes the inner exception here.
                            errorHandler.ReportError(new InvalidProgramException(string.Format("Failed to create NodeType {0}", nodeType), ex));
                        }
                    }
                    else
                        errorHandler.ReportError(new InvalidProgramException(string.Format("Parameterless constructor on NodeType {0} not found", nodeType)));
                }
                else
                    errorHandler.ReportError(new InvalidProgramException(string.Format("NodeType {0} definde, but empty", nodeType)));
            }
            else
                errorHandler.ReportError(new InvalidProgramException(string.Format("NodeType {0} not found", nodeType)));

            return null;    // could not create the control
        }

        /// <summary>
        /// Get an ImageList
        /// </summary>
        public static ImageList CreateImageList(this AppSetup setup)
        {
            ImageList il = new ImageList();
            if (setup.Icons != null)
                SwitchAppIcon.FromAppIcon(setup.Icons, il);

            // Returns null rather than an empty list when no images were added, for example when
            // setup.Icons is null.
            return il.Images.Count > 0 ? il : null;
        }
    }
}
