/*
 * Keeps a set of named distribution parameter objects (illustrations), one selected by the Picked
 * name, and turns the selected one into an allocator or distribution. It does this through a
 * factory looked up by that name in the central distributions registry. Illustrations are created
 * on first request and kept, so switching Picked back and forth preserves each one's values. XML
 * goes through DynXML, except that a cabinet holding only a fix value is written compactly as
 * element text. Changes to the selected illustration, and replaced list entries, surface as a
 * "Distribution" PropertyChanged event.
 */
using System;
using System.Linq;
using System.ComponentModel;
using System.Xml;
using System.Xml.Serialization;
using System.Collections.Generic;
using Evdavik.DynXML;

namespace Evdavik.Distribution
{
    [TypeConverter(typeof(CabinetConverter))]
    [System.Diagnostics.DebuggerDisplay("Cabinet {Picked} {PickedIllustration}")]
    [System.ComponentModel.Editor(typeof(CabinetUITypeEditor), typeof(System.Drawing.Design.UITypeEditor))]
    public class Cabinet : IDynXML, INotifyPropertyChanged
    {
        #region Members
        /// <summary>
        /// XML elements that DynXML could not map; any entry here rules out the compact text form.
        /// </summary>
        protected readonly List<XmlElement> m_unknown;

        /// <summary>
        /// Element text: the fix value in the compact form, filled by the otherElements getter and
        /// read back by its setter or by MyText.
        /// </summary>
        private string m_text;

        /// <summary>
        /// Raw selection; Picked reads null as fix, and _Picked is what gets serialized.
        /// </summary>
        private string m_picked;
        readonly BindingList<Illustration> m_distributions;

        public event PropertyChangedEventHandler PropertyChanged;
        #endregion Members

        #region ctor
        public Cabinet()
        {
            m_unknown = new List<XmlElement>();
            m_distributions = new BindingList<Illustration>();
            m_distributions.ListChanged += m_distributions_ListChanged;
        }



        /// <summary>
        /// Only ItemChanged is forwarded, which SetIllustration raises when it replaces an entry of
        /// the same name; adds and removes are not reported.
        /// </summary>
        void m_distributions_ListChanged(object sender, ListChangedEventArgs e)
        {
            if (e.ListChangedType == ListChangedType.ItemChanged)
            {
                OnPropertyChanged("Distribution");
            }
        }
        #endregion ctor
        #region XML serialization

        [XmlAnyElement]
        public XmlElement[] otherElements
        {
            get
            {
                // Compact form: with no unknown elements and one IllustrateFix picked as fix, the
                // value goes to the text with the round-trip "R" format and invariant culture,
                // e.g. 1234.5 becomes "1234.5", and no child elements are written.
                if (m_unknown.Count == 0 && m_distributions.Count == 1 && Picked == "fix")
                {
                    IllustrateFix fx = m_distributions[0] as IllustrateFix;
                    if (fx != null)
                    {
                        m_text = fx.hoehe.ToString("R", System.Globalization.NumberFormatInfo.InvariantInfo);
                        return null;
                    }
                }
                return DynClass.DynXmlSave(this);
            }

            set
            {
                // Null elements with text present means the compact form. FixedValue = 0 first
                // makes Picked "fix"; the list is then rebuilt with one fix illustration parsed
                // from the text, which stays 0 if parsing fails.
                if (value == null && !string.IsNullOrEmpty(m_text))
                {
                    FixedValue = 0;
                    m_distributions.Clear();
                    m_unknown.Clear();

                    double dd;
                    double.TryParse(m_text, System.Globalization.NumberStyles.Float, System.Globalization.NumberFormatInfo.InvariantInfo, out dd);
                    m_distributions.Add(new IllustrateFix { Name = "fix", hoehe = dd });
                }
                else
                {
                    DynClass.DynXmlLoad(value, this);
                }
            }
        }
        [XmlIgnore]
        IList<System.Xml.XmlElement> IDynXML.unknown { get { return m_unknown; } }
        #endregion XML Serialization attributes

        #region  cabinet string support
        [XmlIgnore]
        string IDynXML.xmltext
        {
            get { return m_text; }
            set { m_text = value; }
        }

        [XmlText]
        public string MyText
        {
            get { return m_text; }
            set
            {
                m_text = value;
                // Mono's XmlSerializer does not call the otherElements setter when no elements
                // follow, so the compact fix form (text only) is also read here.
                if (m_distributions.Count == 0 && m_unknown.Count == 0 && !string.IsNullOrWhiteSpace(m_text))
                    otherElements = null;
            }
        }

        public override string ToString()
        {
            return new CabinetConverter().ConvertToString(this);
        }
        #endregion

        #region serialization
        [XmlIgnore]
        System.Collections.Generic.IEnumerable<IDynXMLSpecification> IDynXML.specs
        {
            get { return ((Distributions)this.Distributions).XMLSpecifications; }
        }

        [XmlIgnore]
        System.Collections.IList IDynXML.dynobjects
        {
            get { return m_distributions; }
        }



        [XmlElement("Picked")]
        public string _Picked
        {
            get
            {
                // Hidden in the compact form so that only the text is written.
                if (m_unknown.Count == 0 && m_distributions.Count == 1 && m_picked == "fix")
                    return null;
                return m_picked;
            }
            set
            {
                m_picked = value;
                // A null selection while text is present is read as the compact fix form.
                if (m_picked == null && !string.IsNullOrEmpty(m_text))
                {
                    m_picked = "fix";
                }
            }
        }
        #endregion serialization

        #region Picked
        [XmlIgnore]
        public string Picked
        {
            // A cabinet that never had a selection counts as fix.
            get { return m_picked ?? "fix"; }
            set
            {
                if (m_picked != value)
                {
                    m_picked = value;
                    OnPropertyChanged("Picked");
                }
            }
        }

        protected void OnPropertyChanged(string name)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(name));
        }

        [XmlIgnore]
        public DistributionFactory PickedFactory => this.Distributions.GetSafe(Picked);

        private Evdavik.Distribution.IDistributions Distributions => Central.Instance.Get<IDistributions>(Sole.Distributions);

		[XmlIgnore]
		public Illustration PickedIllustration => GetIllustration ( Picked, true);

		/// <summary>
		/// Matches names case-insensitively. On a miss with CreateIfNecessary set, the registry's
		/// factory creates, stores and subscribes to a new one; an unknown name throws
		/// InvalidOperationException, and without creation a miss returns null.
		/// </summary>
		public Illustration GetIllustration (string name, bool CreateIfNecessary)
		{
			Illustration d = m_distributions.FirstOrDefault (x => string.Equals (name, x.Name, StringComparison.OrdinalIgnoreCase));

			if (d == null & CreateIfNecessary)
			{
				DistributionFactory f = this.Distributions.GetSafe(name);
				if (f == null)
					throw new InvalidOperationException("Distribution '" + name + "' not found");

				d = f.CreateIllustration();
				m_distributions.Add(d);
				d.PropertyChanged += Cabinet_PropertyChanged;
			}

			return d;
		}


		/// <summary>
		/// Replaces the entry whose name matches case-insensitively, keeping its position, or
		/// appends ill when none matches.
		/// </summary>
		public void SetIllustration(Illustration ill)
		{
			for (int i = 0; i < m_distributions.Count; i++)
				if (string.Equals(m_distributions[i].Name, ill.Name, StringComparison.OrdinalIgnoreCase))
				{
					m_distributions[i] = ill;
					return;
				}

			m_distributions.Add(ill);
		}

		void Cabinet_PropertyChanged(object sender, PropertyChangedEventArgs e)
		{
			// Only the currently picked illustration is forwarded; false keeps this lookup from
			// creating one.
			if (sender == GetIllustration(Picked, false))
				OnPropertyChanged("Distribution");
		}
		#endregion Picked

		#region Factory member
		/// <summary>
		/// Both create the picked illustration first if it is missing.
		/// </summary>
		public Destiny.IAllocator CreateAllocator() { return PickedFactory.CreateAllocator(PickedIllustration); }
		public Destiny.IDistribution CreateDistribution() { return PickedFactory.CreateDistribution(PickedIllustration); }
		#endregion Factory member

		[XmlIgnore]
		public bool IsFix { get { return this.Picked == "fix"; } }

		[XmlIgnore]
		public double FixedValue
		{
			get				{ return ((IllustrateFix)this.PickedIllustration).hoehe; }
			// Picked is set before the cast so PickedIllustration resolves to the fix
			// illustration; the getter throws InvalidCastException when another distribution is
			// picked.
			set				{ this.Picked ="fix"; ((IllustrateFix)this.PickedIllustration).hoehe = value; }
		}
	}

	public static class CabinetExtension
	{
		/// <summary>
		/// Null, or a fix cabinet whose value is 0, counts as empty; FixedValue is read only for
		/// fix cabinets and may create the fix illustration.
		/// </summary>
		public static bool IsNullOrEmpty (this Cabinet c)
		{
			if (c == null)
				return true;

			if (c.IsFix && c.FixedValue== 0)
				return true;

			return false;
		}
	}
}
