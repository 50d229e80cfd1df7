/*
 * Keeps a sheet's style classes in two maps: all classes by name, and the root classes, whose
 * derived classes form a tree below them. Sheets chain through Parent, and style classes walk that
 * chain to find same-named classes higher up. SetStyles rebuilds both maps from the root classes.
 * Load and Save move the whole sheet through XmlSerializer and close the stream or writer they
 * were given.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml;
using System.Xml.Serialization;
using System.Linq;
namespace Evdavik.Styles
{
    public class StyleSheet :IStyleClassCollection, IStyleSheet
    {
        /// <summary>
        /// Holds every class by name, roots and derived alike; the default comparer makes class
        /// names case-sensitive, unlike style keys.
        /// </summary>
        protected Dictionary<string,IStyleClass> m_styles;
        /// <summary>
        /// Holds only the top-level classes, each of which is also in m_styles.
        /// </summary>
        protected Dictionary<string, IStyleClass> m_rootstyles;
        public string Label
        {
            get;
            set;
        }

        public StyleSheet()
        {
            m_styles = new Dictionary<string,IStyleClass>();
            m_rootstyles = new Dictionary<string, IStyleClass>();
        }
        [XmlIgnore]
        public IStyleSheet Parent
        {
            get;
            set;
        }
        #region IStyleClassCollection Members

        IStyleClass[] IStyleClassCollection.RootClasses
        {
            get { return m_rootstyles.Values.ToArray(); }
        }

        #endregion

        #region IStyleSheet Members

        IStyleClass IStyleSheet.this[string classname]
        {
            get
            {
                IStyleClass sc;
                // A missing name gives null rather than an exception, and the inheritance lookups
                // test for that null.
                if (m_styles.TryGetValue(classname, out sc))
                    return sc;
                return null;
            }
        }

        bool IStyleSheet.Contains(string classname)
        {
            return m_styles.ContainsKey(classname);
        }

        #endregion

        void IStyleClassCollection.AddDerivedClass(IStyleClass newitem, IStyleClass parentitem)
        {
            // Dictionary.Add throws on a duplicate class name, and both items must be StyleClass
            // instances or the casts throw.
            m_styles.Add(newitem.ClassName, newitem);
            ((StyleClass)parentitem).AddDerivedClass((StyleClass)newitem);
        }

        void IStyleClassCollection.AddRootClass(IStyleClass newitem)
        {
            m_styles.Add(newitem.ClassName, newitem);
            m_rootstyles.Add(newitem.ClassName, newitem);                                
            
        }

        void IStyleClassCollection.RemoveDerivedClass(IStyleClass newitem, IStyleClass parentitem)
        {
            
        }

        void IStyleClassCollection.RemoveRootClass(IStyleClass newitem)
        {
            
        }
        protected void SetStyles(StyleClass[] value)
        {
            // Both maps are cleared, and then each root and its derived classes are added
            // recursively; a name appearing twice anywhere in the tree makes Add throw.
            m_styles.Clear();
            m_rootstyles.Clear();
            foreach (StyleClass s in value)
            {
                m_rootstyles.Add(s.ClassName, s);
                AddDerivedClasses(s);
            }
        }
        protected void AddDerivedClasses(StyleClass so)
        {
            m_styles.Add(so.ClassName, so);
            if (so.DerivedClasses != null)
            {
                foreach (StyleClass s in so.DerivedClasses)
                {
                    AddDerivedClasses(s);
                }
            }
        }
        public static StyleSheet Load(Stream stream)
        {
            XmlSerializer ser = new XmlSerializer(typeof(StyleSheet));
            // DTDs are ignored and no resolver is set, so no external entities are fetched while
            // reading.
            XmlReaderSettings settings = new XmlReaderSettings { DtdProcessing = DtdProcessing.Ignore, XmlResolver = null };
            StyleSheet res;
            using (XmlReader reader = XmlReader.Create(stream, settings))
                res = (StyleSheet)ser.Deserialize(reader);
            // The caller's stream is closed here and cannot be read again afterwards.
            stream.Close();
            return res;
        }
        public void Save(TextWriter stream)
        {
            XmlSerializer ser = new XmlSerializer(typeof(StyleSheet));
            ser.Serialize(stream,this);
            stream.Close();
        }
        public object Style(string classname, Style s)
        {
            IStyleSheet ss = this;
            IStyleClass sc = ss[classname];
            if (sc != null)
                return this.Style(sc, s);
            return null;
        }
        /// <summary>
        /// Walks from the class up through its owner's parent styles until one stores the value.
        /// When that chain ends, the walk restarts at the class with the root's name in the parent
        /// sheet. Returns null once no parent sheet or matching class remains.
        /// </summary>
        public object Style( IStyleClass rootclass,Style s)
        {
            string _rootname = rootclass.ClassName;
            IStyleSheet current = this;
            IStyleClass sc = rootclass;            
            while (true)
            {
                object o = sc.StoredStyle(s);
                if (o != null)
                    return o;
                sc = sc.Owner.GetParent().GetStyle();
                if (sc == null)
                {
                    current = current.Parent;
                    if (current != null)
                        sc = (current as IStyleClassCollection)[_rootname];
                    if ((current == null)||(sc==null))
                        break;
                }
                continue;
            }
            return null;
        }
    }
}
