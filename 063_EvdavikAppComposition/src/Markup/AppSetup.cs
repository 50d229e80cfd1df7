/*
 * Holds the serializable application setup: switches, nodes, icons, modules, config files, options
 * pages, extensions and a culture name. Switches are kept in a dictionary keyed by each switch's
 * Name, compared ignoring case, so Switch can find one by its full class-and-member name.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Evdavik.AppComposition.Modules;
using Evdavik.Services;
using Evdavik.Intern;
using System.Xml.Serialization;

namespace Evdavik.AppComposition.Markup
{
    [XmlRoot]
    public class AppSetup
    {
        /// <summary>
        /// Stays null until Switches is assigned or AddSwitch runs. Keys are fixed when an entry is
        /// added, so a later change to a switch's ClassName or MemberName does not rekey it.
        /// </summary>
        private Dictionary<string, AppSwitch> m_switches;

        public AppSwitch[] Switches
        {
            get
            {
                var d = m_switches;
                return d?.Values?.ToArray();
            }
            set
            {
                // Assigning null clears the lookup. Two switches whose Names differ only by case
                // make ToDictionary throw ArgumentException.
                m_switches = value?.ToDictionary(x => x.Name, StringComparer.OrdinalIgnoreCase);
            }
        }

        public List<AppNode> Nodes { get; set; }

        public List<AppIcon> Icons { get; set; }

        public List<AppModule> Modules { get; set; }

        public List<AppConfigFile> ConfigFiles { get; set; }

        public string[] OptionsPages { get; set; }

        public string[] Extensions { get; set; }

        public string culture { get; set; }



        public static readonly CentralKey<ILoadedModules> LoadedModules = "LoadedModules";

        /// <summary>
        /// Starts every list and array empty, so callers can add to them without null checks.
        /// </summary>
        public AppSetup()

        {
            this.Nodes = new List<AppNode>();
            this.Icons = new List<AppIcon>();
            this.Modules = new List<AppModule>();
            this.ConfigFiles = new List<AppConfigFile>();
            this.OptionsPages = new string[0];
            this.Extensions = new string[0];
        }

        public AppSwitch Switch(string membername)
        {
            AppSwitch result;
            if (m_switches == null || !m_switches.TryGetValue(membername, out result))
                return null;
            return result;
        }

        public void AddSwitch(AppSwitch aswitch)
        {
            if (m_switches == null)
                m_switches = new Dictionary<string, AppSwitch>(StringComparer.OrdinalIgnoreCase);
            // Add throws ArgumentException when a switch with the same Name, ignoring case, is
            // already present.
            m_switches.Add(aswitch.Name, aswitch);
        }
    }
}
