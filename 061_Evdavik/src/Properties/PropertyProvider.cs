namespace Evdavik.Properties
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Linq;
    using System.Xml;
    using System.Xml.Serialization;
    using Conversion;
    using Intern;
    using Properties.Manipulation;
    using Structures;

    /// <summary>
    /// Repräsentiert eine Menge von Eigenschaften auf Basis eines <see cref="ProviderTemplate"/>
    /// Bereitstellung der Indexierung und je nach Möglichkeit auch PropertiesToXml
    /// Sie ist zwar in Wesentlichen reiner Datenspeicher, kann aber mit aber mit einem Serializer umgehen.
    /// </summary>
    /// <example>
    /// Sample Code :
    ///     Itemgröße = 10*Height ;
    ///     var pt = UniqueStructure.Create(new double[] { 3, 10, 33, 10, 5 });
    ///     pt["Number"]=1,pt["Transport"]=9;
    ///     // => pt.Height=9
    ///     pt.SetItem("Itemgröße", 100);
    ///     // => pt.Height=10
    ///     pt["Number"]=2,pt["Transport"]=10;
    ///     // => pt.Height=5
    ///     pt.SetItem("Itemgröße", 100);
    ///     // => pt.Height=20
    /// </example>
    public class PropertyProvider : IProviderReference
    {
        #region internal Fields

        /// <summary>
        /// Kerndaten
        /// </summary>
        internal PropertyStorage m_data;

        /// <summary> Referenz auf das verwendete Template. </summary>
        private ProviderTemplate m_template;

        /// <summary>
        /// liste der nicht verwendeten XML Tag
        /// </summary>
        protected XMLUniqueNodeList m_UniqueNodeList;

        #endregion

        #region Public Constructors

        /// <summary> Konstruktor. </summary>
        public PropertyProvider()
        {
            // By default a new template fills in declared default values; set this to false before
            // assigning Template to skip that.
            this.InitializeDefault = true;
        }

        #endregion

        #region Public Events
        #region Delegates

        /// <summary> Haupt-Eventfunktion nach Bedarf auf <see cref="double" /> gestellt </summary>
        /// <param name="sender"> Absender </param>
        /// <param name="propertyname"> Name</param>
        /// <param name="oldvalue"> XXX</param>
        /// <param name="newvalue"> XXX </param>
        public delegate void PropertyChangedDelegate(PropertyProvider sender, string propertyname, Object oldvalue, object newvalue);

        #endregion

        #endregion

        #region Public Properties

        /// <summary> Eigenschaft Indexer String Zugriff accessiert GetProperty und
        /// SetProperty .
        /// </summary>
        /// <param name="key"> Key </param>
        ///
        /// <value> Der Schlüssel. </value>
        /// <returns> Wert </returns>
        public double this[string key]
        {
            [DebugMark(Style=MarkStyle.ProviderString)] get
            {
                // Throws through SafeAccessorOf when the name is not in the template or not of
                // type double.
                return this.m_template.SafeAccessorOf<double>(key)[this];
            }
            [DebugMark(Style = MarkStyle.ProviderString)] set
            {
                IPropertyAccessor<double> acc =  m_template.SafeAccessorOf<double>(key);;
                // The handler is copied once so the null check and the call use the same delegate;
                // the old value is read only when someone is listening.
                var property = this.PropertyChanged;
                if (property != null)
                {
                    object oldvalue = acc[this];
                    acc[this] = value;
                    // Raised after the write and with the accessor's name rather than the key, so
                    // listeners see the stored name.
                    property(this, acc.Name, oldvalue, value);
                }
                else acc[this] = value;
            }
        }

        /// <summary> Eigenschaft Indexer String Zugriff accessiert GetProperty und
        /// SetProperty .
        /// </summary>
        /// <param name="key"> Key </param>
        ///
        /// <value> Der Schlüssel. </value>
        /// <returns> Wert </returns>
        public double this[IDType<Prop> key]
        {
            [DebugMark(Style = MarkStyle.ProviderString)] get
            {
                return this.m_template.SafeAccessorOf<double>(key)[this];
            }
            [DebugMark(Style = MarkStyle.ProviderString)] set
            {
                IPropertyAccessor<double> acc = m_template.SafeAccessorOf<double>(key);
                var property = this.PropertyChanged;
                if (property != null)
                {
                    object oldvalue = acc[this];
                    acc[this] = value;
                    property(this, acc.Name, oldvalue, value);
                }
                else acc[this] = value;
            }
        }

        /// <summary> Eigenschaft Indexer PropertyAccessor. </summary>
        /// <param name="acc"> Accessor</param>
        ///
        /// <value> Der Accessor </value>
        /// <returns> Wert </returns>
        public double this[IPropertyAccessor<double> acc]
        {
            [DebugMark(Style = MarkStyle.ProviderIndex)] get
            {
                return acc[this];
            }
            [DebugMark(Style = MarkStyle.ProviderIndex)] set
            {
                var property = this.PropertyChanged;
                if (property != null)
                {
                    object oldvalue = acc[this];
                    acc[this] = value;
                    property(this, acc.Name, oldvalue, value);
                }
                else acc[this] = value;
            }
        }

        /// <summary> Eigenschaft Indexer PropertyAccessor. </summary>
        /// <param name="acc"> Accessor</param>
        ///
        /// <value> Der Accessor </value>
        /// <returns> Wert </returns>
        public bool this[IPropertyAccessor<bool> acc]
        {
            [DebugMark(Style = MarkStyle.ProviderIndex)] get
            {
                return acc[this];
            }
            [DebugMark(Style = MarkStyle.ProviderIndex)] set
            {
                var property = this.PropertyChanged;
                if (property != null)
                {
                    object oldvalue = acc[this];
                    acc[this] = value;
                    property(this, acc.Name, oldvalue, value);
                }
                else acc[this] = value;
            }
        }

        /// <summary> Eigenschaft Indexer PropertyAccessor. </summary>
        /// <param name="acc"> Accessor</param>
        ///
        /// <value> Der Accessor </value>
        /// <returns> Wert </returns>
        public int this[IPropertyAccessor<int> acc]
        {
            [DebugMark(Style = MarkStyle.ProviderIndex)] get
            {
                return acc[this];
            }
            [DebugMark(Style = MarkStyle.ProviderIndex)] set
            {
                var property = this.PropertyChanged;
                if (property != null)
                {
                    object oldvalue = acc[this];
                    acc[this] = value;
                    property(this, acc.Name, oldvalue, value);
                }
                else acc[this] = value;
            }
        }
        /// <summary> Eigenschaft Indexer PropertyAccessor. </summary>
        /// <param name="acc"> Accessor</param>
        ///
        /// <value> Der Accessor </value>
        /// <returns> Wert </returns>
        public DateTime this[IPropertyAccessor<DateTime> acc]
        {
            [DebugMark(Style = MarkStyle.ProviderIndex)] get
            {
                return acc[this];
            }
            [DebugMark(Style = MarkStyle.ProviderIndex)] set
            {
                var property = this.PropertyChanged;
                if (property != null)
                {
                    object oldvalue = acc[this];
                    acc[this] = value;
                    property(this, acc.Name, oldvalue, value);
                }
                else acc[this] = value;
            }
        }

        /// <summary> Eigenschaft Indexer PropertyAccessor. </summary>
        /// <param name="acc"> Accessor</param>
        ///
        /// <value> Der Accessor </value>
        /// <returns> Wert </returns>
        public string this[IPropertyAccessor<string> acc]
        {
            [DebugMark(Style = MarkStyle.ProviderIndex)] get
            {
                return acc[this];
            }
            [DebugMark(Style = MarkStyle.ProviderIndex)] set
            {
                var property = this.PropertyChanged;
                if (property != null)
                {
                    // The old value is read before the write, since some accessors might map to
                    // the same storage and the value is overwritten by the assignment.
                    string oldvalue = acc[this];
                    acc[this] = value;
                    property(this, acc.Name, oldvalue, value);
                }
                else acc[this] = value;
            }
        }

        /// <summary> Eigenschaft Indexer String Zugriff accessiert GetProperty und
        /// SetProperty .
        /// </summary>
        /// <param name="key"> Key </param>
        ///
        /// <value> Der Schlüssel. </value>
        /// <returns> Wert </returns>
        public object GetObject(String key)
        {
            return m_template.SafeAccessorOf(key).get_Value(this);
        }

        /// <summary> Setzt den Wert über den Schlüssel. </summary>
        /// <param name="key"> Der Schlüssel. </param>
        /// <param name="value"> Der Wert. </param>
        public void SetObject(String key,object value)
        {
            this.m_template.SafeAccessorOf(key).set_Value(this, value);
        }

        /// <summary> Eigenschaft Indexer String Zugriff accessiert GetProperty und
        /// SetProperty .
        /// </summary>
        /// <param name="key"> Key </param>
        ///
        /// <value> Der Schlüssel. </value>
        /// <returns> Das Objekt. </returns>
        public object GetObject(IDType<Prop> key)
        {
            return m_template.SafeAccessorOf(key).get_Value(this);
        }

        /// <summary> Setzt den Wert über den Schlüssel. </summary>
        /// <param name="key">   Der Schlüssel.</param>
        /// <param name="value"> Der Wert. </param>
        public void SetObject(IDType<Prop> key, object value)
        {
            this.m_template.SafeAccessorOf(key).set_Value(this, value);
        }

    /// <summary> Eigenschaft Indexer String Zugriff accessiert GetProperty und
        /// SetProperty .
        /// </summary>
        /// <remarks>
        /// zusätzlicher KeyZugriff 
        /// </remarks>
        /// <param name="key"> Key </param>
        /// <returns> Wert </returns>
        [DebugMark(Style = MarkStyle.ProviderString)]
        public T get_ItemObject<T>(String key)
        {
            return this.m_template.SafeAccessorOf<T>(key)[this];
        }

        /// <summary>Same as get_ItemObject, the name callers use.</summary>
        public T ItemObject<T>(String key) => get_ItemObject<T>(key);
        /// <summary>Value of any type through its accessor (e.g. the _Poll_ object of a simulated year).</summary>
        public T GetItemObject<T>(IPropertyAccessor<T> acc) => acc[this];


        /// <summary> Eigenschaft Indexer String Zugriff accessiert GetProperty und
        /// SetProperty .
        /// </summary>
        /// <remarks>
        /// zusätzlicher KeyZugriff 
        /// </remarks>
        /// <param name="key"> Key </param>
        /// 
        /// <returns> Wert </returns>
        [DebugMark(Style = MarkStyle.ProviderString)]
        public T get_ItemObject<T>(IDType<Prop> key)
        {
            return m_template.SafeAccessorOf<T>(key)[this];
        }


        /// <summary> Eigenschaft Indexer String Zugriff accessiert GetProperty und
        /// SetProperty .
        /// </summary>
        /// <remarks>
        /// zusätzlicher KeyZugriff 
        /// </remarks>
        /// <param name="key">   Der Schlüssel.              </param>
        /// <param name="value"> Der Wert. </param>
        [DebugMark(Style = MarkStyle.ProviderString)]
        public void set_ItemObject<T>(String key, T value)
        {
            var acc = this.m_template.SafeAccessorOf<T>(key);
            var property = this.PropertyChanged;
            if (property != null)
            {
                T oldvalue = acc[this];
                acc[this] = value;
                // Unlike the accessor overloads, this passes the key as given, so the reported
                // name keeps the caller's spelling.
                property(this, key, oldvalue, value);
            }
            else acc[this] = value;
        }

        /// <summary> Eigenschaft Indexer "XXX -Accessor". </summary>
        /// <remarks>
        /// zusätzlicher KeyZugriff 
        /// </remarks>
        /// <param name="key">   XXX</param>
        /// <param name="value"> XXX </param>
        [DebugMark(Style = MarkStyle.ProviderString)]
        public void set_ItemObject<T>(IDType<Prop> key, T value)
        {
            var acc = this.m_template.SafeAccessorOf<T>(key);
            var property = this.PropertyChanged;
            if (property != null)
            {
                T oldvalue = acc[this];
                acc[this] = value;
                property(this, key, oldvalue, value);
            }
            else acc[this] = value;
        }

        /// <summary> Eigenschaft Indexer "PropertyAccessor". </summary>
        /// <remarks>
        /// zusätzlicher KeyZugriff 
        /// </remarks>
        /// <param name="acc">   Accessor</param>
        [DebugMark(Style = MarkStyle.ProviderIndex)]
        public T get_ItemObject<T>(IPropertyAccessor acc)
        {
            // Reads through the untyped value and casts, so T must match the stored type or an
            // InvalidCastException is thrown.
            return (T)acc.get_Value(this);
        }
        [DebugMark(Style = MarkStyle.ProviderIndex)]
        public T get_ItemObject<T>(IPropertyAccessor<T> acc)
        {
            return acc[this];
        }


        /// <summary> Eigenschaft Indexer "PropertyAccessor". </summary>
        /// <remarks>
        /// zusätzlicher KeyZugriff 
        /// </remarks>
        /// <param name="acc">   Accessor</param>
        /// <param name="value"> Der Wert. </param>
        [DebugMark(Style = MarkStyle.ProviderIndex)]
        public void set_ItemObject<T>(IPropertyAccessor acc, T value)
        {
            var property = this.PropertyChanged;
            if (property != null)
            {
                T oldvalue = (T)acc.get_Value(this);
                acc.set_Value(this, value);
                property(this, acc.Name, oldvalue, value);
            }
            else acc.set_Value(this, value);
        }
        [DebugMark(Style = MarkStyle.ProviderIndex)]
        public void set_ItemObject<T>(IPropertyAccessor<T> acc, T value)
        {
            var property = this.PropertyChanged;
            if (property != null)
            {
                T oldvalue = acc[this];
                acc[this] = value;
                property(this, acc.Name, oldvalue, value);
            }
            else acc[this] = value;
        }


        /// <summary> Ruft andere XML-Elemente dieser Konfiguration ab oder legt sie fest.
        ///
        /// </summary>
        /// <returns> alle nicht anderweitig verwendeten xml Elemente. </returns>
        [Browsable(false)]
        [XmlAnyElement]
        public XmlElement[] otherElements
        {
            get
            {
                // A provider without a template, or with SaveReadOnly set, saves all members;
                // otherwise read-only members are left out.
                return this.XmlElements(this.m_template == null || this.m_template.SaveReadOnly? ProviderTemplate.SavingOptions.all : ProviderTemplate.SavingOptions.nowriteables);
            }
            set
            {
                // Keeps the XML nodes so that a template assigned later can still load them in
                // InternalTemplateChanged; deserialisation may set this before the template.
                this.m_UniqueNodeList = new XMLUniqueNodeList(value);
                if (this.m_template != null)
                    this.m_template.FromXML(this, this.m_UniqueNodeList);
            }
        }
        /// <summary>
        /// Erstellt eine kopie dieser Struktur
        /// </summary>
        /// <remarks>
        /// durch den Target Parameter wird das Erstellen im Vorfeld auf ein vom Original abweichendes kompatibles Template verweigeführt.
        /// </remarks>
        /// <param name="TargetTemplate">das zu verwendende Template, muss mit dieser Instanz Kompatibel sein.</param>
        /// <returns>Erstellte Instanz.</returns>
        public virtual PropertyProvider CreateCopy(IPropertyProviderCreator TargetTemplate = null)
        {
            if (TargetTemplate == null)
                return this.m_template.CreateCopy(this);
            var twrapper = TargetTemplate as ITemplateWrapper;
            // A read-only wrapper produces a read-only copy instead of a normal one.
            if(twrapper!=null && twrapper.IsReadonly)
                return twrapper.CreateReadonlyCopy(this);

            
            return TargetTemplate.CreateCopy(this);
        }
        
        #endregion

        #region Public Methods

        /// <summary> vergleicht zwei Eigenschaftsmengen. </summary>
        /// <param name="p">                 XXX</param>
        /// <param name="bDifferencesOnly"> XXX</param>
        /// <returns> Enthaltene Zeichenfolgen. </returns>
        public virtual String[] CompareTo(PropertyProvider p, bool bDifferencesOnly)
        {
            var types = new[] { typeof(double) };
            var ret = new List<string>();

            // Only writable double members are compared. With the same template, values are
            // compared per member; otherwise by name, and names missing here are skipped.
            if (this.Template == p.Template)
            {
                foreach (PropertyValueTemplate prop in p.Template.GetTemplates())
                {
                    if (types.Contains(prop.DataType))
                    {
                        if (prop.Writeable)
                        {
                            var source = prop.get_Value(this);
                            var dest = prop.get_Value(p);

                            // Equals on boxed values is exact, so even tiny floating-point
                            // differences are reported; each line reads name: this value;other
                            // value.
                            if (!dest.Equals(source))
                                ret.Add(string.Format("{0}: {1};{2}", prop.Name, source, dest));
                        }
                    }
                }
            }
            else
            {
                foreach (PropertyValueTemplate prop in p.Template.GetTemplates())
                {
                    if (types.Contains(prop.DataType))
                    {
                        if (prop.Writeable)
                        {
                            var source = this.Template.GetTemplate(prop.Name);
                            if (source != null)
                            {
                                var sval = source.get_Value(this);
                                var dvalue = prop.get_Value(p);

                                if (!dvalue.Equals(sval))
                                    ret.Add(string.Format("{0}: {1};{2}", prop.Name, sval, dvalue));
                            }
                        }
                    }
                }
            }
            return ret.ToArray();
        }

        /// <summary> Kopien double from. </summary>
        /// <param name="source">         Quelle </param>
        /// <param name="sourceAccessor"> Quell-Accessoren </param>
        public void CopyDoubleFrom(PropertyProvider source, IEnumerable<IPropertyAccessor<double>> sourceAccessor)
        {
            if (this.Template == source.Template)
            {
                foreach (var acc in sourceAccessor)
                    this[acc] = source[acc];
            }
            else
            {
                foreach (var acc in sourceAccessor)
                    this[acc.Name] = source[acc];
            }
        }

        /// <summary> Kopien double from. </summary>
        /// <param name="source"> Quelle </param>
        /// <param name="member"> Namen der zu kopierenden Werte </param>
        public void CopyDoubleFrom(PropertyProvider source, IEnumerable<string> member)
        {
            foreach (var acc in member)
                this[acc] = source[acc];
        }

        /// <summary> kopiert die Eigenschaften in eien andere Menge. das wird verwendet wenn die
        /// zu kopierenden Eigenschaften erst zu Laufzeit bekannt sind 
        /// t an.
        /// </summary>
        /// <param name="p">     Ziel des Kopiervorganges.</param>
        /// <param name="types"> Art der Eigenschaft die Kopiert werden soll (gegenwärtig
        /// wird nur double unterstützt).</param>
        public virtual void CopyTo(PropertyProvider p, IList<Type> types)
        {
            if (this.Template == p.Template)
            {
                foreach (PropertyValueTemplate prop in p.Template.GetTemplates())
                {
                    if (types.Contains(prop.DataType))
                    {
                        // Only writable members of the listed types are copied; with different
                        // templates, members missing from the source are skipped.
                        if (prop.Writeable)
                            prop.CopyValue(this, p);
                    }
                }
            }
            else
            {
                foreach (PropertyValueTemplate prop in p.Template.GetTemplates())
                {
                    if (types.Contains(prop.DataType))
                    {
                        if (prop.Writeable)
                        {
                            var source = this.Template.GetTemplate(prop.Name);
                            if (source != null)
                            {
                                prop.set_Value(p, source.get_Value(this));
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Erstellt einen neuen Multiplier für das mit Item benannte Elemente im Template
        /// </summary>
        /// <param name="item">der gesuchte Schlüllel, ist <see cref="PropertyProvider.Template"/> nicht gesetzt oder exestiert der geuschte Name nicht
        /// wirde es ein InvalidOperationException geworfen, zu beachten bezieht sich dies auf Arten im Berechnung</param>
        /// <returns>IMultiply object</returns>
        public MultiplyParticels GetMultiplier(String item)
        {
            if (this.Template == null)
            {
                throw new InvalidOperationException("no template for growitem");
            }

            // The multiplier is built on the source template and then rebound to this provider's
            // template, so groups defined only at the source level still work here.
            var rt = Template.SourceTemplate.GetSafeTemplate(item).SafePrepareMultiply (Template.SourceTemplate);
            rt.ChangeTemplate(Template);
            return rt;
        }

        /// <summary> Ermöglicht eine lineare Vergrößerung der Objekte einer vorgegeben
        /// gruppierten Eigenschaft.
        /// </summary>
        /// <remarks>
        /// Z.b. GrowItem("Item",1.5) multipliziert alle Berechnungen von "Item" mit 1.5.
        /// </remarks>
        /// <param name="item">   XXX</param>
        /// <param name="factor">   XXX</param>
        public void GrowItem(String item, double factor)
        {
            this.GetMultiplier(item).SelfMultiply(this, factor);
        }

        /// <summary> Eigenschaft Wachstum Punkt. </summary>
        /// <param name="item">         XXX</param>
        /// <param name="factor">       XXX</param>
        public void GrowItem(IDType<Prop> item, double factor)
        {
            if (this.Template == null)
            {
                throw new InvalidOperationException("no template for growitem");
            }

            // Unlike the string overload, this builds the multiplier directly on the current
            // template, without going through SourceTemplate.
            this.Template.GetSafeTemplate(item).SafePrepareMultiply(Template).SelfMultiply(this, factor);
        }

        /// <summary>
        /// Ermöglicht die Propertywerte um einen absoluten Wert zu erhöhen.
        /// </summary>
        /// <param name="item">Propertygruppe</param>
        /// <param name="factor">factor, der auf den Propertywert angewendet wird</param>
        /// <param name="addition">der absolute Wert, der hinzuaddiert wird, falls der Wert 0 ist.</param>
        public void GrowItemWithAddition(String item, double factor, double addition)
        {
            this.GetMultiplier(item).SelfMultiplyWithAddition(this, factor, addition);
        }
        /// <summary>
        /// Ermöglicht die Propertywerte um einen absoluten Wert zu erhöhen.
        /// </summary>
        /// <param name="item">Propertygruppe</param>
        /// <param name="factor">factor, der auf den Propertywert angewendet wird</param>
        /// <param name="addition">der absolute Wert, der hinzuaddiert wird, falls der Wert 0 ist.</param>
        public void GrowItemWithAddition(MultiplyParticels item ,double factor, double addition)
        {
            item.SelfMultiplyWithAddition(this, factor, addition);
        }

        public void GrowItem(IPropertyAccessor<double> item, double factor)
        {
            // An accessor with its own IMul is used as is; otherwise the whole group with the
            // accessor's name is scaled.
            IMul mul = item as IMul;
            if (mul != null)
                mul.Mul(this, factor);
            else this.GrowItem(item.Name, factor);
        }

        /// <summary>
        /// Ermöglicht eine lineare Vergrößerung der Objekte einer vorgegeben gruppierten Eigenschaft.
        /// Und runden auf Nachkommastelle
        /// </summary>
        /// <param name="item">Propertygruppe</param>
        /// <param name="factor">multiplikationswert dieser sollte nicht 1 sein, ansonsten können unerwünschte rundungen auftreten</param>
        /// <param name="precision">zulässige nachkommastellen</param>
        public void GrowItem(String item, double factor,int precision)
        {
            var mult = GetMultiplier(item);
            mult.SelfMultiply(this, factor, precision);
        }

        /// <summary>
        /// Ermöglicht eine lineare Vergrößerung der Objekte einer vorgegeben gruppierten Eigenschaft.
        /// Und runden auf Nachkommastelle
        /// </summary>
        /// <param name="item">Propertygruppe</param>
        /// <param name="factor">multiplikationswert dieser sollte nicht 1 sein, ansonsten können unerwünschte rundungen auftreten</param>
        /// <param name="precision">zulässige nachkommastellen</param>
        public void GrowItem(IPropertyAccessor<double> item, double factor, int precision)
        {
            var m = item as IMul;
            if (m != null)
                m.Mul(this, factor, precision);
            else GrowItem(item.Name, factor, precision);
        }

        /// <summary>
        /// Fst die Werte der Propertiescollection in einen xml-Element Objektbaum
        /// </summary>
        /// <returns>Element welches die Values und ihre Schluessel enthaelt</returns>
        public XmlElement[] XmlElements(ProviderTemplate.SavingOptions options)
        {
            if (this.m_UniqueNodeList == null)
                this.m_UniqueNodeList = new XMLUniqueNodeList();
            if (this.m_template != null)
                this.m_template.ToXML(this, this.m_UniqueNodeList,options);
            return this.m_UniqueNodeList.Elements;
        }

        /// <summary> Setzt die Eigenschaftengruppe auf die Defaulteinstellung.      </summary>
        public void SetItem(String item, double newvalue)
        {
            if (this.Template == null)
            {
                throw new InvalidOperationException("no template for growitem");
            }

            var part = this.Template.GetSafeTemplate(item).SafePrepareMultiply(Template);
            // The whole group value is put into the first part and the rest set to 0; for example,
            // SetItem with 100 on three parts gives 100, 0 and 0.
            this[part.parts[0]] = newvalue;
            for (int i = 1; i < part.parts.Count; i++)
                this[part.parts[i]] = 0;                 // Sonst kann imCpanel der Wert von anderen Accessoren die auf den gleichen Wert mappen auftreten
        }

        /// <summary> setzt die ganze Struktur auf Null, macht aber nicht Changed.</summary>
        public virtual void SetZero()
        {
            // Requires a template. Each writable member gets its type's zero, and no
            // PropertyChanged is raised because pvt writes around the indexers.
            foreach (PropertyValueTemplate pvt in this.Template.GetTemplates())
                if (pvt.Writeable)
                    pvt.set_Value(this, Primitives.GetZero(pvt.DataType));
        }

        /// <summary>
        /// Erstellt Templates für die XML-Elemente, die keinem Member dieser Klasse entsprechen.
        /// </summary>
        /// <param name="dataType">Datentyp der erstellten Templates.</param>
        public PropertyDataTemplate[] TemplatesFromXML(Type dataType)
        {
            // Only XML elements that do not match a member name of this runtime type become
            // templates; this requires XML to have been loaded first.
            return m_UniqueNodeList.Elements.Where(x=>GetType().GetMember(x.Name).Length==0).Select(x=>
                PropertyDataTemplate.Create(x.Name,dataType)
                ).ToArray();
        }
        #endregion

        #region Non-public Methods

        /// <summary>
        /// automatischer Teil des Templatewechsels
        /// </summary>
        private void InternalTemplateChanged()
        {
            if (this.m_template != null)
            {
                // Changing the template always replaces storage, so values from the previous
                // template are lost; XML loading later restores only what the XML contains.
                this.m_data = new PropertyStorage(m_template.GetStorageTemplate());
                if (this.InitializeDefault)
                {
                    // Read-only wrappers receive no defaults; default values come from
                    // SourceTemplate, but are written through the matching accessor of the current
                    // template.
                    if (!(m_template is ITemplateWrapper) || !((ITemplateWrapper)m_template).IsReadonly)
                    {
                        foreach (PropertyValueTemplate proptpl in this.m_template.SourceTemplate.GetTemplates())
                        {
                            // Failure to set one default is ignored so the remaining defaults are
                            // still applied.
                            try
                            {
                                PropertyValueTemplate rpt = this.m_template.GetTemplate(proptpl.Name);
                                if (proptpl.Writeable && rpt != null && rpt.Writeable && !Evdavik.Compiler.AccessorAttributes.Changeless(rpt)
                                    && (proptpl.DefaultValue) != null)
                                    this.set_ItemObject<object>((IPropertyAccessor)rpt, proptpl.DefaultValue);
                            }
                            catch (Exception)
                            {
                            }
                        }
                    }
                }
                // XML is loaded after the defaults so that stored values take precedence over
                // default values.
                if (m_UniqueNodeList != null)
                    this.m_template.FromXML(this, this.m_UniqueNodeList);
            }
            else
            {
                this.m_data = null;
            }
        }

        #endregion

        #region Protected Methods

        /// <summary> Wird nach einem Wechsel des Templates aufgerufen. </summary>
        protected virtual void OnTemplateChanged()
        {
        }

        #endregion

        #region Properties

        /// <summary>
        /// soll der Standardwert initialisieren
        /// </summary>
        public bool InitializeDefault { get; set; }

        /// <summary>
        /// ist die zugrundeliegende Speicherklasse.
        /// </summary>
        public PropertyStorage Storage { get { return m_data; } }
        

        /// <summary>
        /// ist die Referenz auf das <see cref="PropertyTemplate"/>, daß alle Zugriffswege auf diese Instanz erklärt.
        /// Ist das Template durch ein inkompatibeles ersetzt worden, gehen die vorherigen Werte verloren.
        /// </summary>
        [XmlIgnore]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public ProviderTemplate Template
        {
            get
            {
                return this.m_template;
            }

            set
            {
                // The order matters: storage is rebuilt before OnTemplateChanged runs, so
                // overrides already see the new storage.
                this.m_template = value;
                this.InternalTemplateChanged();
                this.OnTemplateChanged();
            }
        }
        #endregion

        #region IProviderReference Members

        PropertyProvider IProviderReference.Provider
        {
            get { return this;}
        }

        #endregion
        /// <summary>
        /// trift auf wenn die Einstellung von Members sich ändert.
        /// </summary>
        public event PropertyChangedDelegate PropertyChanged;
    }

}
