/*
 * Holds named distribution illustrations plus the name of the selected one, whose factory and
 * illustration build allocators and distributions. XML goes through DynClass via otherElements,
 * except that a cabinet holding only one fix illustration and no unknown elements is written as
 * just its number in the element text. Reading that bare text back rebuilds the fix illustration.
 * PropertyChanged reports "Picked" when the selection changes and "Distribution" when a list item
 * is replaced or the picked illustration raises its own event.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Linq;
using System.Collections.Generic;
using System.Globalization;
using System.Xml.Serialization;
using System.Xml;
using Evdavik.Distribution;
using Evdavik.Destiny;
using Evdavik.DynXML;

namespace Evdavik.Distribution
{
	/// <summary>Storage of exactly one distribution</summary>
	/// The distribution with 'Name' = 'Picked' is the current distribution
	[TypeConverter(typeof(CabinetConverter)),Editor(@"DistributionApplication.CabinetUITypeEditor","UITypeEditor")]
	[System.Diagnostics.DebuggerDisplay("Cabinet {Picked} {PickedIllustration}")]
	public class Cabinet: IDynXML, INotifyPropertyChanged
	{
		protected readonly List<XmlElement> m_unknown;
		String m_text;
		String m_picked; //name of the distribution to use
		readonly BindingList<Illustration> m_distributions;

		public event PropertyChangedEventHandler PropertyChanged;

		public Cabinet()
		{
			m_unknown = new List<XmlElement>();
			m_distributions = new BindingList<Illustration>();
			m_distributions.ListChanged += new ListChangedEventHandler(m_distributions_ListChanged);
		}

		private void m_distributions_ListChanged(object sender, ListChangedEventArgs e)
		{
			// Only item replacement is forwarded; adding, removing or clearing illustrations
			// raises no Distribution change.
			if(e.ListChangedType == ListChangedType.ItemChanged)
			{
				OnPropertyChanged("Distribution");
			}
		}

		//------------------------------
		// SERIALISATION
		//------------------------------

		#region IDynXMLPersistent Members

		[XmlAnyElement]
		public XmlElement[] otherElements
		{
			get
			{
				// Compact form: with hoehe 2.5 the text becomes "2.5" and no child elements are
				// written. "R" with invariant culture lets the value parse back to the same
				// double.
				if( m_unknown.Count ==0 && m_distributions.Count == 1 && Picked == "fix")
				{
					var ill = m_distributions[0] as IllustrateFix;
					if( ill!=null)
					{
						m_text = ill.hoehe.ToString("R", System.Globalization.NumberFormatInfo.InvariantInfo);
						return null;
					}
				}
				return DynClass.DynXmlSave(this);
			}

			set
			{
				// A null element array with non-empty text means the compact form, so the list is
				// rebuilt from the number alone.
				if (value == null && !string.IsNullOrEmpty(m_text))
				{
					//backward compatibility text contains distribution value
					FixedValue = 0;
					m_distributions.Clear();
					m_unknown.Clear();
					double newva;
					// If parsing fails, newva stays 0 and the fix value becomes 0.
					double.TryParse(m_text,System.Globalization.NumberStyles.Float,System.Globalization.NumberFormatInfo.InvariantInfo, out newva);

					m_distributions.Add(new IllustrateFix(){Name="fix", hoehe = newva});
				}
				else
				{
					DynClass.DynXmlLoad(value,this);
				}
			}
		}
		[XmlIgnore]
		System.Collections.Generic.IList<XmlElement> Evdavik.DynXML.IDynXML.unknown
		{
			get { return m_unknown; }
		}
		[XmlIgnore]
		string Evdavik.DynXML.IDynXML.xmltext
		{
			get
			{
				return m_text;
			}
			set
			{
				m_text = value;
			}
		}
		/// <summary>Legacy - clear if distributions are new</summary>
		[XmlText]
		public string MyText
		{
			get
			{
				return m_text;
			}
			set
			{
				m_text = value;
			}
		}

		#endregion
		public override string ToString()
		{
			return new CabinetConverter().ConvertToString(this);
		}
		[XmlIgnore]
		System.Collections.Generic.IEnumerable<IDynXMLSpecification> Evdavik.DynXML.IDynXML.specs
		{
			get { return Distributions.XMLSpecifications; }
		}
		[XmlIgnore]
		System.Collections.IList Evdavik.DynXML.IDynXML.dynobjects
		{
			get { return m_distributions; }
		}
		[XmlElement("Picked")]
		public string _Picked 
		{
			// Returns null in the compact case, so no Picked element is written beside the bare
			// value.
			get
			{
				//backwardcompatibility text contains fix distribution
				if (m_unknown.Count == 0 && m_distributions.Count == 1 && m_picked=="fix")
					return null;
				return m_picked;
			}
			set
			{
				m_picked = value;
				// With no Picked element, legacy text implies the fix distribution.
				if (m_picked == null && !string.IsNullOrEmpty(m_text))
				{
					//backward compatibility text contains distribution value
					m_picked = "fix";
				}
			}
		}

		/// <summary>Name of the distribution to use.</summary>
		[XmlIgnore]
		public string Picked
		{
			get
			{
				// An unset selection means the fix distribution.
				if (m_picked == null)
					return "fix";
				return m_picked;
			}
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
		public DistributionFactory PickedFactory {
			get
			{
				return Distributions.GetSafe(Picked);
			}
		}
		[XmlIgnore]
		public Illustration PickedIllustration
		{
			get
			{
				return GetIllustration(Picked,true);
			}
		}

		public Illustration GetIllustration(string name, bool CreateIfNecessary)
		{
			// Names match case-insensitively and the first match wins.
			var ret = m_distributions.FirstOrDefault(x=>string.Equals(name,x.Name,StringComparison.OrdinalIgnoreCase));
			if( ret==null && CreateIfNecessary)
			{
				var f = Distributions.GetSafe(name);
				// Only reached when creation is requested; an unknown name throws instead of
				// returning null.
				if (f == null)
					throw new InvalidOperationException("Distribution '" + name + "' not found");
				ret = f.CreateIllustration();
				m_distributions.Add(ret);
				// Lets the cabinet report edits to an illustration it created itself.
				ret.PropertyChanged += Cabinet_PropertyChanged;
			}
			return ret;
		}
		public void SetIllustration(Illustration ill)
		{
			// Replaces the illustration with the same name (case-insensitive) in place, which
			// raises Distribution through ListChanged. Otherwise it appends, which raises nothing.
			for (int i = 0; i < m_distributions.Count;++i)
				if (string.Equals(m_distributions[i].Name, ill.Name, StringComparison.OrdinalIgnoreCase))
				{
					m_distributions[i] = ill;
					return;
				}
			m_distributions.Add(ill);
		}

		void Cabinet_PropertyChanged(object sender, PropertyChangedEventArgs e)
		{
			// Passing false keeps this check from creating an illustration as a side effect.
			if (sender == GetIllustration(Picked,false))
			{
				OnPropertyChanged("Distribution");
			}
		}
		public Evdavik.Destiny.IAllocator CreateAllocator()
		{
			// PickedIllustration creates the illustration if it is missing, so the factory
			// receives one for the current name.
			return PickedFactory.CreateAllocator(PickedIllustration);
		}
		public Evdavik.Destiny.IDistribution CreateDistribution()
		{
			return PickedFactory.CreateDistribution(PickedIllustration);
		}
		[XmlIgnore]
		public bool IsFix
		{
			get
			{
				return Picked == "fix";
			}
		}
		[XmlIgnore]
		public double FixedValue 
		{
			get
			{
				// Throws InvalidCastException if the picked illustration is not an IllustrateFix.
				return ((IllustrateFix) PickedIllustration).hoehe; 
			}
			set
			{
				// Selecting fix first makes PickedIllustration resolve to the fix illustration,
				// creating it if absent.
				Picked = "fix";
				((IllustrateFix)PickedIllustration).hoehe = value;
			}
		}
	}

}
