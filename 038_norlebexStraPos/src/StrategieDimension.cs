/*
 * Holds one strategy dimension: traffic-light thresholds, dated readings, measures, a risk
 * inventory, and links to other dimensions through parent key names. Ampel classifies a value as
 * green, yellow or red. steuerungsbedarf combines importance, target/actual gap, latest light and
 * risk inventory into a control need, and CompareTo sorts by it, highest first. ChildTree and
 * ParentTree build TreeNode hierarchies over the inventory and use a stack to stop at cycles.
 * Setting titel raises Rename.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Linq;
using System.Xml.Serialization;
using teldarel.common;
using Evdavik;
using Evdavik.Services;
using System.Windows.Forms;
using System.Collections.Generic;
using System.Collections;

namespace norlebex.StraPos
{
	public class StrategieDimension : KatalogDimension, ICloneable, IComparable
	{
		public static float[] bedeutungsfactor { get; set; }
		static StrategieDimension()
		{
			// Indexed by bedeutung 0..2; importance 0 gives factor 0 and so a control need of 0.
			bedeutungsfactor = new[] { 0, 1, 2f };
		}
		public StrategieDimension()
		{
		}
		public StrategieDimension(string nr, string bezeichnung)
		{
			this.nr = nr;
			_titel = bezeichnung;
		}
		/// <summary>
		/// Copies number, title, opt and both pole labels from the catalog entry; all other fields
		/// keep their defaults.
		/// </summary>
		public StrategieDimension(KatalogDimension r)
			: this(r.nr, r._titel)
		{
			opt = r.opt;
			pol1 = r.PolNiedrig;
			pol2 = r.PolHoch;
		}

		public int Ampel(float w)
		{
			int ampsign = -1;
			// Without both thresholds and a value no light can be set; -1 is shown as white.
			if (float.IsNaN(SchwelleGelb) | float.IsNaN(SchwelleRot) | float.IsNaN(w))
				return -1;
			// Rising scale, e.g. yellow 10 and red 20: a value of 5 gives 0, 15 gives 1, 25 gives
			// 2.
			if (SchwelleGelb < SchwelleRot)
			{
				if (w < SchwelleGelb)
					ampsign = 0; //Grün
				else
					ampsign = w >= SchwelleRot ? 2 : 1;
			}
			else if (w >= SchwelleRot)
			{
				ampsign = w >= SchwelleGelb ? 0 : +1;
			}
			else
				ampsign = 2;
			return ampsign;
		}

		public Brush AmpelBrush(float w)
		{
			switch (Ampel(w))
			{
				case 0:
					return Brushes.Green;
				case 1:
					return Brushes.Yellow;
				case 2:
					return Brushes.Red;
				default:
					return Brushes.White;
			}
		}

		/// <summary>
		/// bedeutung outside 0..2 gives an empty string.
		/// </summary>
		public string BedeutungText()
		{
			if (bedeutung >= 0 & bedeutung <= 2)
			{
				Evdavik.ILocalizeString T = Evdavik.Services._CentralServices.Translator(Evdavik.Central.Instance);
				string[] t = { T["VC.Unwichtig"], T["VC.Wichtig"], T["VC.SehrWichtig"] };
				return t[bedeutung];
			}
			else
				return string.Empty;
		}

		/// <summary>
		/// A null or empty title falls back to the localized "unnamed" text.
		/// </summary>
		public string bezeichnung()
		{
			if (!string.IsNullOrEmpty(titel))
				return titel;
			return Evdavik.Services._CentralServices.Translator(Evdavik.Central.Instance)["SPos.unnamed"];
		}

		public TreeNode[] ChildTree(Strategieinventar si, System.Collections.Stack Stack)
		{
			// returns tree children of this StrategieDimension, containing this as parent
			List <TreeNode> L = new List<TreeNode>();
			// The stack holds the current path, so a dimension already on it is not expanded
			// again. Pop restores the stack for the caller.
			Stack.Push(this);   //Tree-Building terminieren, wenn Baum-Rekursion erreicht
			foreach (StrategieDimension I in si.StrategienMitKennzahl)
			{
				// A child is any dimension with a key whose parents list this dimension's key; the
				// tree node text is the child's key.
				if (!Stack.Contains(I) & I.HasParent(strategischekennzahl))
				{
					TreeNode T = new TreeNode(I.strategischekennzahl);
					T.Nodes.AddRange(I.ChildTree(si, Stack));
					L.Add(T);
				}
			}
			Stack.Pop();
			return L.ToArray();
		}

		public virtual object Clone()
		{
			return this.MemberwiseClone();
		}

		/// <summary>
		/// Sorts descending by control need: 5 against 3 gives -1, so this item comes first. NaN
		/// values go after all numbers, and two NaN values compare equal.
		/// </summary>
		public int CompareTo(object obj)
		{
			float f1 = steuerungsbedarf();
			float f2 = ((StrategieDimension)obj).steuerungsbedarf();
			int ret;
			if (!float.IsNaN(f1))
				ret = !float.IsNaN(f2) ? Math.Sign(f2 - f1) : -1;
			else
				ret = !float.IsNaN(f2) ? +1 : 0;
			return ret;
		}

		/// <summary>
		/// Takes the first other dimension whose key equals p and tells whether it lists this key
		/// as a parent; with no match it is false.
		/// </summary>
		public bool HasChild(string p, Strategieinventar si)
		{
			return si.StrategienMitKennzahl.Where(d => !(d == this) && d.strategischekennzahl == p).Select(d => d.HasParent(strategischekennzahl)).FirstOrDefault();
		}

		public bool HasChild(StrategieDimension d)
		{
			// A dimension never counts as its own child.
			return d != this && d.HasParent(strategischekennzahl);
		}

		public bool HasParent(string p)
		{
			if (parents == null)
				return false;
			else
				return parents.Any(x => x == p);
		}

		/// <summary>
		/// The last element of the array is taken as the latest reading; the array is not sorted by
		/// date here.
		/// </summary>
		public String LetzteMessung()
		{
			if (messwerte == null || messwerte.Length == 0)
				return string.Empty;
			return messwerte[messwerte.Length - 1].DatumDt.ToShortDateString();
		}

		public float LetzterMesswert()
		{
			if (messwerte == null || messwerte.Length == 0)
				return float.NaN;
			return messwerte[messwerte.Length - 1].WertSg;
		}

		/// <summary>
		/// Gives the worst light over all readings, or -1 if there are none or none can be
		/// classified.
		/// </summary>
		public int MaxAmpel()
		{
			if (messwerte == null || messwerte.Length == 0)
				return -1;
			return messwerte.Max(x => Ampel(x.WertSg));
		}

		/// <summary>
		/// Parent keys that resolve to no dimension, or to one already on the path, are skipped.
		/// The stack is only pushed when parents exist.
		/// </summary>
		public TreeNode[] ParentTree(Strategieinventar si, System.Collections.Stack stack)
		{ // returns tree children of this StrategieDimension, containing parents
			List<TreeNode> ret = new List<TreeNode>();
			if (parents != null)
			{
				stack.Push(this);   //Tree-Building terminieren, wenn Baum-Rekursion erreicht
				foreach (string p in parents)
				{
					StrategieDimension bd = si.StrategieVonKennzahl(p);
					if (bd != null && !stack.Contains(bd))
					{
						TreeNode T = new TreeNode(p);
						T.Nodes.AddRange(bd.ParentTree(si, stack));
						ret.Add(T);
					}
				}
				stack.Pop();
			}
			return ret.ToArray();
		}

		public float steuerungsbedarf()
		{
			// Importance 1, target 4, actual 2 and light 1 give 1 * (2 + 1 + (1 + 1) * 0.5) = 4.
			// Without readings, Ampel's -1 lowers the sum by 1. bedeutung must be 0..2 here.
			double s = bedeutungsfactor[bedeutung] * (Math.Abs(soll - ist) + Ampel(LetzterMesswert()) + (Math.Abs(soll - 3) + Math.Abs(ist - 3)) * 0.5);
			// Reads the backing field, so no empty risk inventory is created just to compute the
			// factor.
			if (_risikoinventar != null)
				s *= _risikoinventar.Steuerungsbedarf(this);
			return (float)s;
		}

		public float SummeEinfuehrungskostenJeMassnahmeStatus(int status, ref int count)
		{
			float f = 0F;
			// count is reset first, so it only counts measures with the given status; a null list
			// gives 0 and 0.
			count = 0;
			if (massnahmen.list != null)
			{
				foreach (Massnahme m in massnahmen.list)
				{
					if (m.Status == status)
					{
						f += m.Einfuehrungskosten;
						count++;
					}
				}
			}
			return f;
		}

		/// <summary>
		/// Gives the days since the last reading minus the cycle: cycle 30 and a reading 45 days
		/// old give 15, and negative means not yet due. It is 0 when there are no readings, for a
		/// cycle of 0 or -1 ("as needed"), or for a reading date of zero ticks.
		/// </summary>
		public int UeberwachungExceed()
		{
			if (messwerte == null)
				return 0;
			if (messwerte.Length==0)
				return 0;
			if (zyklus <= 0)
				return 0;
			if (messwerte[messwerte.Length - 1].DatumDt.Ticks <= 0)
				return 0;
			return new TimeSpan(DateTime.Now.Ticks - messwerte[messwerte.Length - 1].DatumDt.Ticks).Days - this.zyklus;
		}

		public bool UeberwachungNoetig()
		{
			return UeberwachungExceed() > 0;
		}

		/// <summary>
		/// zyklus is a day count; -1 means as needed, and unlisted values give an empty string.
		/// </summary>
		public string ZyklusText()
		{
			Evdavik.ILocalizeString T = Evdavik.Services._CentralServices.Translator(Evdavik.Central.Instance);
			switch (zyklus)
			{
				case 720:
					return T["VC.ZweiJahre"];
				case 360:
					return T["VC.Jahr"];
				case 180:
					return T["VC.Halbjahr"];
				case 90:
					return T["VC.Quartal"];
				case 30:
					return T["VC.Monat"];
				case 7:
					return T["VC.Woche"];
				case 1:
					return T["VC.Tag"];
				case -1:
					return T["VC.NachBedarf"];
				default:
					return string.Empty;
			}
		}

		public delegate void RenameEventHandler();
		public event RenameEventHandler Rename;

		public string owner { get; set; }
		public string erfassungsdatum { get; set; }
		public string zielsetzung { get; set; }
		public string beschreibung { get; set; }
		public string bewertung { get; set; }
		public string quelle { get; set; }
		public string strategischekennzahl { get; set; }
		public int stratkennzahlindex { get; set; }
		public string messgroesse { get; set; }
		public int zyklus { get; set; }
		public int soll { get; set; }
		public int ist { get; set; }
		public float SchwelleGelb { get; set; }
		public float SchwelleRot { get; set; }
		public int bedeutung { get; set; }
		public float wichtigkeit { get; set; }
		public int direction { get; set; }
		public string kennzahl { get; set; }
		Massnahmen m_massnahmen { get; set; }
		public Massnahmen massnahmen
		{
			// Created on first read, so massnahmen is never null for callers.
			get { return m_massnahmen ?? (m_massnahmen = new Massnahmen()); }
			set { m_massnahmen = value; }
		}
		/// <summary>
		/// Each reading is serialized as a repeated "messwert" element.
		/// </summary>
		[XmlElement("messwert")]
		public Messwert[] messwerte { get; set; }
		public QualifiedSingle planwert { get; set; }
		public QualifiedSingle istwert { get; set; }
		public string sollwert { get; set; }
		public string[] parents { get; set; }
		protected Risikoinventar _risikoinventar { get; set; }
		public Risikoinventar risikoinventar
		{
			get
			{
				return _risikoinventar ?? (_risikoinventar = new Risikoinventar());
			}
			set { _risikoinventar = value; }
		}
		
		/// <summary>
		/// Kept out of XML; the value is stored in _titel, and each set raises Rename after storing
		/// it.
		/// </summary>
		[XmlIgnore]
		public string titel
		{
			get { return _titel; }
			set
			{
				_titel = value;
				Rename?.Invoke();
			}
		}
	}
}
