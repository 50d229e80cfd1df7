/*
 * Abstract base for distribution descriptions: subclasses supply description text, formula,
 * expected value and emptiness, and report edits through PropertyChanged via OnPropertyChanged.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Xml;
using System.Xml.Serialization;
// using teldarel.classes;
using teldarel.common;
// using teldarel.dependency;
// using Evdavik.Controls;

namespace Evdavik.Distribution
{
    [DebuggerDisplay("Illustration {Name} {HtmlFormula()}")]
    public abstract class Illustration : INotifyPropertyChanged
    {
        public abstract string Description(Evdavik.Formatting.INumberConvertible<double> currency);

        public abstract Double Erwartungswert();

        public abstract string HtmlFormula();

        public abstract bool IsEmpty();

        /// <summary>
        /// XmlChoiceIdentifier lets the name be read from any of six element names, while NameType
        /// always returns CT.Name, so writing always uses Name; the name actually read is kept in
        /// m_readname.
        /// </summary>
        [XmlElement("Name")]
        [XmlElement("name")]
        [XmlElement("Typ")]
        [XmlElement("typ")]
        [XmlElement("Type")]
        [XmlElement("type")]
        [XmlChoiceIdentifier("NameType")]
        public string Name { get; set; }

        [XmlIgnore]
        public CT NameType
        {
            get
            {
                return CT.Name;
            }
            set
            {
                m_readname = value;
            }
        }

        /// <summary>
        /// Shallow copy: reference fields and the PropertyChanged subscribers are shared with the
        /// original.
        /// </summary>
        public Illustration Clone()
        {
            return (Illustration)MemberwiseClone();
        }

        /// <summary>
        /// Null means nothing to check; overrides return their messages instead.
        /// </summary>
        public virtual string Validate()
        {
            return null;
        }

        protected void OnPropertyChanged(string item)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(item));
        }
        public event PropertyChangedEventHandler PropertyChanged;
        #region workaround
        protected CT m_readname;
        #endregion
        #region CodeFirst
        public enum CT
        {
            Name,
            name,
            Typ,
            typ,
            Type,
            type
        }
        #endregion
    }
}
