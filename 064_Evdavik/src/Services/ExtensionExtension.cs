/*
 * Gives Extension typed accessors for three optional UI hooks: options pages, root tree nodes and
 * an about control. Each helper looks up a delegate through GetService using its typed key and
 * invokes it with the caller's arguments. When the lookup yields null, the helper returns null
 * instead of throwing.
 */
using Evdavik.Documents;

namespace Evdavik.Services
{
    public static class ExtensionExtension
    {
        public static System.Windows.Forms.Control[] OptionsPages(this Extension ext, IFormOptions form, IDocument doc) =>
            ext.GetService(OptionsPagesKey)?.Invoke(form, doc);

        public static System.Windows.Forms.TreeNode[] GetRootNodes(this Extension ext, IDocument doc, DocumentContext context) =>
            ext.GetService(RootNodesKey)?.Invoke(doc, context);

        public static System.Windows.Forms.Control GetAboutControl(this Extension ext) =>
            ext.GetService(AboutControlKey)?.Invoke();

        /// <summary>
        /// The key's type argument fixes the delegate signature that GetService returns, so the
        /// string name alone picks the hook.
        /// </summary>
        public static ExtensionKey<System.Func<IFormOptions, IDocument, System.Windows.Forms.Control[]>> OptionsPagesKey =
            "OptionsPages";

        public static ExtensionKey<System.Func<IDocument, DocumentContext, System.Windows.Forms.TreeNode[]>> RootNodesKey =
            "RootNodes";

        public static ExtensionKey<System.Func<System.Windows.Forms.Control>> AboutControlKey =
            "AboutControl";
    }
}
