using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Serialization;
using Evdavik;
using Evdavik.Services;

namespace norlebex.StraPos
{
	/// <summary>A dimension as the strategy catalogue defines it (XML element "strategiedimension").</summary>
	public class KatalogDimension
	{
		/// <summary>Identifier; its prefix names the strategy group (Strategien.Gruppe).</summary>
		public string nr { get; set; }
		[XmlElement("titel")] public string _titel { get; set; }
		/// <summary>Optional dimension: chosen on the option page instead of being taken over.</summary>
		public bool opt { get; set; }
		/// <summary>Texts of the low and the high pole of the scale.</summary>
		public string pol1, pol2;
		[XmlIgnore] public string PolNiedrig => pol1;
		[XmlIgnore] public string PolHoch => pol2;
	}

	/// <summary>One measured value of a KPI.</summary>
	public class Messwert
	{
		public DateTime DatumDt { get; set; }
		public float WertSg { get; set; } = float.NaN;
		public string anmerkung { get; set; }
	}

	/// <summary>A preventive measure of a strategy dimension: its description and status and the quota changes it brings to the plan (summed over the active measures).</summary>
	public class Massnahme
	{
		public string _bezeichnung = string.Empty;
		[XmlIgnore] public string bezeichnung { get => _bezeichnung; set => _bezeichnung = value ?? string.Empty; }
		public bool active = true;
		public double umsatzquote, materialkostenquote, personalkostenquote, sonstigekostenquote, capitalemployedquote, eigenkapitalaenderung;
		public float Einfuehrungskosten, Angefallenekosten;
		public string zielsetzung, wechselwirkungen, Freigegeben_durch, Durchfuehrung_Durch, ausschoepfung_inhaltlich, ausschoepfung_zeitlich;
		public DateTime Freigegeben_am, Durchfuehrung_Begin, Durchfuehrung_Ende;
		public int Art, Status;

		static readonly string[] ArtTexte = { "VC.Vermeiden", "VC.Vermindern", "VC.Ueberwaelzen", "VC.Versichern", "VC.Tragen" };
		// Status 1..4 as the measure's page sets it (RisikoPraeventiveMassnahme: vorhanden, in Einführung, konkrete Planung, angedacht)
		static readonly string[] StatusTexte = { null, "Massnahme.vorhanden", "Massnahme.InEinführung", "Massnahme.konkretePlanung", "Massnahme.angedacht" };
		static string Text(string[] keys, int i) => i >= 0 && i < keys.Length && keys[i] != null ? Central.Instance.Translator()[keys[i]] : string.Empty;
		public string arttext() => Text(ArtTexte, Art);
		public string statustext() => Text(StatusTexte, Status);
		public static string statustext(int status) => Text(StatusTexte, status);
	}

	/// <summary>The measures of a dimension.</summary>
	public class Massnahmen
	{
		[XmlElement("massnahme")] public List<Massnahme> list { get; set; } = new List<Massnahme>();
		[XmlIgnore] public int count => list.Count;
		public Massnahme this[int i] { get => list[i]; set => list[i] = value; }
		public void Add(Massnahme m) => list.Add(m);
		public void RemoveAt(int i) => list.RemoveAt(i);
	}

	/// <summary>The strategy catalogues of the configuration.</summary>
	public static class Katalog
	{
		public const string Default = "NORLEBEX.Strategien";
		/// <summary>The strategy catalogue file the strategy form opens for reading.</summary>
		public static string showfile => System.IO.Path.Combine(System.IO.Path.GetDirectoryName(typeof(Katalog).Assembly.Location), "config", Default + ".xml");
		public static Strategien Strategien(string key) => Central.Instance.Catalog().Get<Strategien>(string.IsNullOrEmpty(key) ? Default : key);
	}
}
namespace Evdavik.Utilities { }
namespace Evdavik.Services { public static partial class _CommonServices { } }
namespace norlebex.StraPos
{
	/// <summary>The risks attached to a strategy dimension.</summary>
	public class Risikoinventar
	{
		[XmlElement("risiko")] public List<Risiko> list { get; set; } = new List<Risiko>();

		/// <summary>Factor (1..2) on the dimension's steering need: 1 plus the mean traffic light of the risks (light of Delta over the yellow threshold as in the strategy map, 0 green .. 2 red, halved).</summary>
		public double Steuerungsbedarf(StrategieDimension d)
		{
			if (list.Count == 0) return 1;
			return 1 + list.Sum(r => Math.Max(0, d.Ampel(r.Delta + d.SchwelleGelb))) / (2.0 * list.Count);
		}
	}
}
namespace Evdavik.TransferItems
{
	/// <summary>Moves a float member to a text box and back; an empty box stands for NaN (not set).</summary>
	public class TransferSingle : TransferItem
	{
		public TransferSingle(System.Windows.Forms.Control formitem, object container, string dataitem) : base(formitem, container, dataitem) { }
		public override void DataToForm() { var v = System.Convert.ToSingle(data); formitem.Text = float.IsNaN(v) ? string.Empty : v.ToString(); }
		public override void FormToData()
		{
			if (m_readonly || Disabled) return;
			var t = formitem.Text.Trim();
			data = t.Length == 0 || !float.TryParse(t, out var v) ? float.NaN : v;
		}
		public override bool validate(ref string comment) => formitem.Text.Trim().Length == 0 || float.TryParse(formitem.Text.Trim(), out _);
	}
}
namespace norlebex.StraPos
{
	/// <summary>A horizontal scale from min to max with two markers: the target (hollow) and the actual value (filled).</summary>
	public class DoubleScaleCell : Evdavik.Elements.Table.TableCell
	{
		readonly System.Drawing.Color color; readonly float soll, ist, min, max;
		public DoubleScaleCell(System.Drawing.Color color, float soll, float ist, float min, float max) { this.color = color; this.soll = soll; this.ist = ist; this.min = min; this.max = max; }
		public override System.Drawing.Size Render(System.Drawing.Graphics g, Evdavik.Elements.Table.TableColumnWidth width)
		{
			size = new System.Drawing.Size(Math.Max(120, width.realwidth), 20);
			width.realwidth = Math.Max(width.realwidth, size.Width);
			return size;
		}
		public override void Draw(System.Drawing.Graphics g, System.Drawing.Point pos)
		{
			if (brush != null) g.FillRectangle(brush, pos.X, pos.Y, size.Width, size.Height);
			float left = pos.X + 8, w = size.Width - 16, y = pos.Y + size.Height / 2f;
			Func<float, float> x = v => left + w * (Math.Min(max, Math.Max(min, v)) - min) / (max - min);
			using (var p = new System.Drawing.Pen(color)) { g.DrawLine(p, left, y, left + w, y); for (float v = min; v <= max; v++) g.DrawLine(p, x(v), y - 3, x(v), y + 3); g.DrawEllipse(p, x(soll) - 5, y - 5, 10, 10); }
			using (var b = new System.Drawing.SolidBrush(color)) g.FillEllipse(b, x(ist) - 3, y - 3, 6, 6);
		}
	}
}
