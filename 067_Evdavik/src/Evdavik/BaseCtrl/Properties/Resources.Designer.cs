namespace Evdavik.BaseCtrl.Properties
{
    using System.Drawing;

    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    public class Resources
    {
        private static global::System.Resources.ResourceManager resourceMan;

        private static global::System.Globalization.CultureInfo resourceCulture;

        [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal Resources()
        { }

        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Resources.ResourceManager ResourceManager
        {
            get
            {
                if ((resourceMan == null))
                {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("Evdavik.BaseCtrl.Properties.Resources", typeof(Resources).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }

        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Globalization.CultureInfo Culture
        {
            get
            {
                return resourceCulture;
            }
            set
            {
                resourceCulture = value;
            }
        }

        internal static Bitmap boldhs
        {
            get
            {
                object obj = ResourceManager.GetObject("boldhs", resourceCulture);
                return ((Bitmap)(obj));
            }
        }

        internal static Bitmap collapse_large
        {
            get
            {
                object obj = ResourceManager.GetObject("collapse_large", resourceCulture);
                return ((Bitmap)(obj));
            }
        }

        internal static Bitmap collapse_small
        {
            get
            {
                object obj = ResourceManager.GetObject("collapse_small", resourceCulture);
                return ((Bitmap)(obj));
            }
        }

        internal static Bitmap collapsed
        {
            get
            {
                object obj = ResourceManager.GetObject("collapsed", resourceCulture);
                return ((Bitmap)(obj));
            }
        }

        public static Bitmap CollapseMinus
        {
            get
            {
                object obj = ResourceManager.GetObject("CollapseMinus", resourceCulture);
                return ((Bitmap)(obj));
            }
        }

        public static Bitmap CollapsePlus
        {
            get
            {
                object obj = ResourceManager.GetObject("CollapsePlus", resourceCulture);
                return ((Bitmap)(obj));
            }
        }

        internal static Bitmap expand_large
        {
            get
            {
                object obj = ResourceManager.GetObject("expand_large", resourceCulture);
                return ((Bitmap)(obj));
            }
        }

        internal static Bitmap expand_small
        {
            get
            {
                object obj = ResourceManager.GetObject("expand_small", resourceCulture);
                return ((Bitmap)(obj));
            }
        }

        internal static Bitmap expanded
        {
            get
            {
                object obj = ResourceManager.GetObject("expanded", resourceCulture);
                return ((Bitmap)(obj));
            }
        }

        internal static Bitmap Fett
        {
            get
            {
                object obj = ResourceManager.GetObject("Fett", resourceCulture);
                return ((Bitmap)(obj));
            }
        }

        internal static Bitmap minus
        {
            get
            {
                object obj = ResourceManager.GetObject("minus", resourceCulture);
                return ((Bitmap)(obj));
            }
        }

        internal static Bitmap plus
        {
            get
            {
                object obj = ResourceManager.GetObject("plus", resourceCulture);
                return ((Bitmap)(obj));
            }
        }
    }
}
