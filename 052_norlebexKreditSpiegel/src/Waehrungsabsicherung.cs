/*
 * A hedge keeps its data in public fields, and a list owns the hedges of a document. Deletion runs
 * through events: RequestDelete raises Deleted, and AddWA subscribes the list's DeleteWA to it. A
 * hedge added through AddWA therefore removes itself from the list, and the list raises WADeleted.
 * Hedges placed into absicherungen directly, as XML deserialization does, lack that subscription.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;
using Evdavik.Aggr;
using teldarel.data;

namespace norlebex.KreditSpiegel
{
	/// <summary>
	/// A currency (or commodity) hedge: 'nominal' units of 'auf' at rate 'kurs' in 'waehrung',
	/// traded on 'begin' (price 'preis'), effective from 'Effektiv' to 'ende'; type = WAType.
	/// </summary>
	public class Waehrungsabsicherung : IMixable, IMixMember
	{
		public delegate void ActivateEventHandler();
		public event ActivateEventHandler Activate;
		public event Action<Waehrungsabsicherung> Deleted;
		public event Action<Waehrungsabsicherung> Modified;

		public string bezeichnung = "";
		/// <summary>
		/// Holds a WAType code as an int; TypeName casts it, so a code outside the enum prints as
		/// its number.
		/// </summary>
		public int type;
		public double nominal;
		public double kurs = 1.0;
		public double preis;
		public string waehrung = "EUR";
		public string auf = "USD";
		public DateTime begin = DateTime.Today;
		public DateTime Effektiv = DateTime.Today;
		public DateTime ende = DateTime.Today.AddYears(1);

		[XmlIgnore]
		public Mix Mixe { get; set; } = Mix.Mix31;

		/// <summary>
		/// Stores the Mix flags as an integer XML attribute, because the Mixe property itself is
		/// ignored by the serializer.
		/// </summary>
		[XmlAttribute("Mixe")]
		public int __Mixe { get => (int)Mixe; set => Mixe = (Mix)value; }

		public string TypeName() => ((norlebex.Risikofaktor.WAType)type).ToString();

		public void OnActivate() => Activate?.Invoke();

		public void RequestDelete() => Deleted?.Invoke(this);

		public void OnModified() => Modified?.Invoke(this);

		public string MixMemberName => bezeichnung;

		public override string ToString() => bezeichnung;
	}

	/// <summary>The currency hedges of a document (member KS.Waehrungsabsicherungen).</summary>
	public class Waehrungsabsicherungen
	{
		public delegate void WAAddedEventHandler(Waehrungsabsicherung wa);
		public delegate void WADeletedEventHandler(Waehrungsabsicherung wa);

		public event WAAddedEventHandler WAAdded;
		public event WADeletedEventHandler WADeleted;

		[XmlElement("Waehrungsabsicherung")]
		public List<Waehrungsabsicherung> absicherungen = new List<Waehrungsabsicherung>();

		public void AddWA(Waehrungsabsicherung wa)
		{
			absicherungen.Add(wa);
			wa.Deleted += DeleteWA;
			WAAdded?.Invoke(wa);
		}

		public void DeleteWA(Waehrungsabsicherung wa)
		{
			// Remove returns false for a hedge that is not in the list, so a repeated delete
			// request neither unsubscribes nor raises WADeleted.
			if (absicherungen.Remove(wa))
			{
				wa.Deleted -= DeleteWA;
				WADeleted?.Invoke(wa);
			}
		}
	}
}
