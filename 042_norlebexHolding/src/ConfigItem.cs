/*
 * Holds one subsidiary entry of the holding: the path of its document, a numeric id, and a
 * multiplier that starts at 1 and can be changed.
 */
using norlebex.Risikofaktor;
using Evdavik.Sim;

namespace norlebex.Holding
{
    public class ConfigItem
    {
        string m_filename;
        public int id;

        public string Filename { get { return m_filename; } set { m_filename = value; } }

        public double Multiplier { get { return m_multiplier; } set { m_multiplier = value; } }
        double m_multiplier = 1;

        public ConfigItem(string filename)
        {
            Filename = filename;
        }

        /// <summary>
        /// Stores the full path.
        /// </summary>
        public ConfigItem(System.IO.FileInfo filename)
        {
            Filename = filename.FullName;
        }

        public ConfigItem()
        {
        }
    }
}
