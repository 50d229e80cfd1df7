/*
 * Holds a set of credit-frame parameters: rating bounds, a currency-tagged maximum and lower
 * frame, a style choice for the maximum frame and two formulas, each raising PropertyChanged only
 * when its value changes. A selected key figure (Param) is resolved lazily from the setup's
 * key-figure list; RatingValue uses it to read a value from an annual statement, and RatingJahr
 * picks that statement or its previous year. XML reading also goes through write-only legacy
 * properties that map old element names onto the current members; their getters throw and their
 * ShouldSerialize methods return false, so XmlSerializer never writes them back.
 */
using Evdavik;
using Evdavik.Controls;
using Evdavik.Validation;
using System;
using System.ComponentModel;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Xml.Serialization;

namespace norlebex.KreditSpiegel
{
	public abstract class LiquiditaetsParameter : INotifyPropertyChanged
	{
		#region Properties
		[IsCurrencyAttribute]
		public double MaxLimi
		{
			get
			{
				return maxLimi;
			}
			set
			{
				// Exact double comparison, so setting NaN raises the event every time because NaN
				// != NaN.
				if (value != maxLimi)
				{
					maxLimi = value;
					OnPropertyChanged("MaxLimi");
				}
			}
		} private double maxLimi = 1.0;
		public double RatingObergrenze
		{
			get
			{
				return ratingObergrenze;
			}
			set
			{
				if (value != ratingObergrenze)
				{
					ratingObergrenze = value;
					OnPropertyChanged("RatingObergrenze");
				}
			}
		} private double ratingObergrenze;
		public double RatingUntergrenze
		{
			get
			{
				return ratingUntergrenze;
			}
			set
			{
				if (value != ratingUntergrenze)
				{
					ratingUntergrenze = value;
					OnPropertyChanged("RatingUntergrenze");
				}
			}
		} private double ratingUntergrenze;
		/// <summary>
		/// Legacy
		/// </summary>
		[XmlElement(ElementName = "NotKKAsMinimum")]
		public bool? __TestNotOnlyKK
		{
			get
			{
				throw new NotSupportedException();
			}

			set
			{
				// Old element with inverted meaning: true selects the Untergrenze style and false
				// the Obergrenze style; a missing or nil value leaves the style unchanged.
				if (value.HasValue) MaxKreditrahmenStyle = value.Value ? MaxKreditrahmenStyle.KKFaktorUntergrenzePlusOberZielreserveOberLiqReserve : MaxKreditrahmenStyle.KKFaktorObergrenzePlusOberZielreserveOberLiqReserve;
			}
		}
		/// <summary>
		/// Legacy
		/// </summary>
		[XmlElement(ElementName = "TestOnlyKK")]
		public bool? __TestOnlyKK__
		{
			get
			{
				// Throwing is harmless only because ShouldSerialize__TestOnlyKK__ returns false,
				// so XmlSerializer never reads this getter.
				throw new NotSupportedException();
			}

			set
			{
				// If both legacy elements are present, whichever setter runs last decides the
				// style.
				if (value.HasValue) MaxKreditrahmenStyle = value.Value ? MaxKreditrahmenStyle.KKFaktorObergrenzePlusOberZielreserveOberLiqReserve : MaxKreditrahmenStyle.KKFaktorUntergrenzePlusOberZielreserveOberLiqReserve;
			}
		}
		public bool ShouldSerialize__TestNotOnlyKK()
		{
			return false;
		}
		public bool ShouldSerialize__TestOnlyKK__()
		{
			return false;
		}
		public MaxKreditrahmenStyle MaxKreditrahmenStyle
		{
			get
			{
				return m_MaxKreditrahmenStyle;
			}
			set
			{
				if (value != m_MaxKreditrahmenStyle)
				{
					m_MaxKreditrahmenStyle = value;
					OnPropertyChanged("MaxKreditrahmenStyle");
				}
			}
		} private MaxKreditrahmenStyle m_MaxKreditrahmenStyle;
		public bool BezugAktuellesJahr
		{
			get
			{
				return bezugAktuellesJahr;
			}
			set
			{
				if (value != bezugAktuellesJahr)
				{
					bezugAktuellesJahr = value;
					OnPropertyChanged("BezugAktuellesJahr");
				}
			}
		} private bool bezugAktuellesJahr;
		public KreditFormula FormelObergrenze
		{
			get
			{
				return formelObergrenze;
			}

			set
			{
				if (value != formelObergrenze)
				{
					formelObergrenze = value;
					OnPropertyChanged("FormelObergrenze");
				}
			}
		} private KreditFormula formelObergrenze = new KreditFormula();
		public KreditFormula FormelMitte
		{
			get
			{
				return formelMitte;
			}

			set
			{
				if (value != formelMitte)
				{
					formelMitte = value;
					OnPropertyChanged("FormelMitte");
				}
			}
		} private KreditFormula formelMitte = new KreditFormula();
		[IsCurrencyAttribute]
		public double UntererKreditrahmen
		{
			get
			{
				return untererKreditrahmen;
			}
			set
			{
				if (value != untererKreditrahmen)
				{
					untererKreditrahmen = value;
					OnPropertyChanged("UntererKreditrahmen");
				}
			}
		} private double untererKreditrahmen;
		#endregion
		#region Constructor
		/// <summary>
		/// Reading Param here triggers its lazy lookup, so the rating bounds start from the first
		/// setup key figure or from a new DispoKennzahl.
		/// </summary>
		protected LiquiditaetsParameter()
		{
			RatingUntergrenze = Param.UntergrenzeDefault;
			RatingObergrenze = Param.ObergrenzeDefault;
			// Both formulas start with the Max operation; a legacy Operation element can later
			// overwrite it for FormelObergrenze only.
			FormelObergrenze.Operation = OperationType.Max;
			FormelMitte.Operation = OperationType.Max;
		}
		#endregion
		#region Serialization
		/// <summary>
		/// Legacy
		/// </summary>
		[XmlElement(ElementName = "Absolute1")]
		public double? __Absolute1
		{
			get
			{
				throw new NotSupportedException();
			}

			set
			{
				// The flat legacy Absolute1, Items and Operation elements all feed
				// FormelObergrenze; FormelMitte gets nothing from them.
				if (value.HasValue) FormelObergrenze.Absolute1 = value.Value;
			}
		}
		/// <summary>
		/// Legacy
		/// </summary>
		[XmlElement(ElementName = "Items")]
		public KreditrahmenItem[] __Items
		{
			get
			{
				throw new NotSupportedException();
			}

			set
			{
				// A null array is ignored, so the formula keeps its current items.
				if (value != null) FormelObergrenze.Items = value;
			}
		}
		/// <summary>
		/// Legacy
		/// </summary>
		[XmlElement(ElementName = "Operation")]
		public OperationType? __Operation
		{
			get
			{
				throw new NotSupportedException();
			}

			set
			{
				if (value.HasValue && value.Value != FormelObergrenze.Operation)
				{
					FormelObergrenze.Operation = value.Value;
					// Raises the event under the legacy name "__Operation", not
					// "FormelObergrenze".
					OnPropertyChanged("__Operation");
				}
			}
		}
		public bool ShouldSerialize__Absolute1()
		{
			return false;
		}
		public bool ShouldSerialize__Items()
		{
			return false;
		}
		public bool ShouldSerialize__Operation()
		{
			return false;
		}
		/// <summary>
		/// Kennzahl: Anstelle einer Enumeration wird einfach der String der gewählten Kennzahl verwendet.
		/// Im Setter werden die Setup-Kennzahlen durchsucht und die Kennzahl übernommen, falls vorhanden.
		/// </summary>
		[XmlElement(ElementName = "kennzahl")]
		public string __kennzahl
		{
			get
			{
				// Serialization stores the key figure by its member string, not the object.
				return Param.member;
			}
			set
			{
				// Matches the member name case-insensitively; if nothing matches, FirstOrDefault
				// yields null, and the next Param read falls back to the first setup key figure
				// again.
				Param = KSSetup.Dispokennzahlen().Kennzahlen.FirstOrDefault(x => string.Equals(value, x.member, StringComparison.OrdinalIgnoreCase));
			}
		}
		/// <summary>
		/// Die Kennzahl bzw. der Rating-Faktor, dessen Untergrenze und Obergrenze
		/// dafür herangezogen wird, Ober- und Untergrenzen zu berechnen.
		/// </summary>
		[XmlIgnore()]
		public DispoKennzahl Param
		{
			get
			{
				// Resolved on first read: the setup's first key figure, or a new DispoKennzahl
				// when the setup returns null. The result is cached in m_DK.
				return m_DK ?? (m_DK = KSSetup.Dispokennzahlen()?.Kennzahlen[0] ?? new DispoKennzahl());
			}
			set
			{
				if (value != m_DK)
				{
					// Setting null clears the cache, so the next read repeats the lookup.
					m_DK = value;
					OnPropertyChanged("Param");
				}
			}
		} private DispoKennzahl m_DK;
		#endregion
		#region Public Members
		/// <summary>
		/// Gibt den Wert der ausgewählten Kennzahl aus dem übergebenen Jahresabschluss zurück.
		/// </summary>
		/// <param name="j">Jahresabschluss, der die Daten enthält.</param>
		/// <exception cref="ArgumentNullException">j ist null.</exception>
		public double RatingValue(teldarel.data.Jahresabschluss j)
		{
			if (j == null) throw new ArgumentNullException();
			// Indexes the statement's properties by the key figure's member name, so the name read
			// back from XML must exist there.
			return ((Evdavik.Properties.PropertyProvider)j)[Param.member];
		}
		/// <summary>
		/// Gibt entweder den Jahresabschluss <paramref name="j"/> oder den VJ zurück,
		/// abhängig von der Einstellung <see cref="BezugAktuellesJahr"/>.
		/// Wird der VJ herangezogen, liefert die Funktion, falls es keinen VJ gibt, den übergebenen JA zurück.
		/// </summary>
		/// <exception cref="ArgumentNullException"><paramref name="j"/> ist null.</exception>
		public Evdavik.Properties.PropertyProvider RatingJahr(teldarel.data.Jahresabschluss j)
		{
			if (j == null) throw new ArgumentNullException();
			// Parsed as BezugAktuellesJahr ? j : (j.Vorjahr ?? j). With the flag false and no
			// previous year, j itself is returned.
			return BezugAktuellesJahr ? j : j.Vorjahr ?? j;
		}
		#endregion
		#region INotifyPropertyChanged
		public event PropertyChangedEventHandler PropertyChanged;
		/// <summary>
		/// CallerMemberName fills in the caller's name only when no argument is given; the setters
		/// above all pass theirs explicitly.
		/// </summary>
		protected void OnPropertyChanged([CallerMemberName] string memberName = "")
		{
			if (PropertyChanged != null)
			{
				PropertyChanged.Invoke(this, new PropertyChangedEventArgs(memberName));
			}
		}
		#endregion
	}
}
