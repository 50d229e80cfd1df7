using System.Reflection;
using System.Resources;

namespace Evdavik.GlobalRes
{
    /// <summary>
    /// Texts of one embedded string resource, looked up ignoring case; "\n" in a text becomes a
    /// line break and a missing name reads as the name itself.
    /// </summary>
    public class StringTable
    {
        protected readonly ResourceManager m_rm;

        public StringTable(string resName, Assembly assembly)
        {
            m_rm = new ResourceManager(resName, assembly) { IgnoreCase = true };
        }

        public string this[string name]
        {
            get
            {
                string text;
                try
                {
                    text = m_rm.GetString(name);
                }
                catch (MissingManifestResourceException)
                {
                    text = null;
                }
                return text?.Replace("\\n", "\r\n") ?? name;
            }
        }
    }
}
