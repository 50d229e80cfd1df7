using System;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace Evdavik.GlobalRes
{
    /// <summary>
    /// Translation table read from the catalogue (XmlSerializer); keys compare ignoring case.
    /// </summary>
    public class LocalizedStrings : ILocalizeString
    {
        public enum MissingKeyMode
        {
            /// <summary>
            /// A missing key throws KeyNotFoundException.
            /// </summary>
            Exception,
            ReturnKey,
            /// <summary>
            /// MissingKeyAction gives the text.
            /// </summary>
            Custom
        }

        public class Entry
        {
            [XmlAttribute("key")]
            public string Key { get; set; }
            [XmlText]
            public string Text { get; set; }
        }

        private readonly Dictionary<string, string> m_texts = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);

        [XmlElement("String")]
        public Entry[] Entries
        {
            get
            {
                var result = new List<Entry>();
                foreach (var x in m_texts)
                    result.Add(new Entry { Key = x.Key, Text = x.Value });
                return result.ToArray();
            }
            set
            {
                m_texts.Clear();
                if (value != null)
                    foreach (var x in value)
                        m_texts[x.Key] = x.Text;
            }
        }

        [XmlIgnore]
        public MissingKeyMode MissingKey { get; set; }

        [XmlIgnore]
        public Func<string, string> MissingKeyAction { get; set; }

        /// <summary>Whether the table holds a text of <paramref name="key"/> (asked without the missing-key handling).</summary>
        public bool Contains(string key) => key != null && m_texts.ContainsKey(key);

        public string this[string key]
        {
            get
            {
                if (key != null && m_texts.TryGetValue(key, out string text))
                    return text;
                switch (MissingKey)
                {
                    case MissingKeyMode.ReturnKey:
                        return key;
                    case MissingKeyMode.Custom:
                        return MissingKeyAction != null ? MissingKeyAction(key) : key;
                    default:
                        throw new KeyNotFoundException("Missing text " + key);
                }
            }
        }

        /// <summary>
        /// The texts of other replace those of the same key here.
        /// </summary>
        public void MergeOverwrite(LocalizedStrings other)
        {
            foreach (var x in other.m_texts)
                m_texts[x.Key] = x.Value;
        }
    }

    /// <summary>
    /// Translator before any string table is loaded: every key is its own text.
    /// </summary>
    public class DesignTimeStrings : ILocalizeString
    {
        public string this[string key] => key;
    }
}
