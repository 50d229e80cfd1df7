/*
 * Builds editors for distribution parameter sets as a three-column table of caption, input and
 * unit label, one row per field, added by the subclass constructors. Number rows use a DoubleBox
 * bound to the named property through m_binder, which is created for the illustration type passed
 * in, and the row's unit label goes to the binder with the format. Cabinet rows are not bound:
 * SetParameter reads each named property by reflection and hands its cabinet, with the number
 * format cluster, to the row's control. Captions are kept with their keys and translated again on
 * every culture change.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Evdavik.BaseCtrl;
using teldarel.common;

namespace Evdavik.Distribution
{
	/// <summary>
	/// Editor of a parameter set as rows of caption, input and unit: number fields are bound by name
	/// through the binder, cabinet fields (meta distributions) are edited in place.
	/// </summary>
	public class FieldEditor : EditControl
	{
		/// <summary>
		/// Column 0 holds captions, column 1 inputs and column 2 unit labels.
		/// </summary>
		private readonly TableLayoutPanel m_table = new TableLayoutPanel { ColumnCount = 3, AutoSize = true, Dock = DockStyle.Fill };
		/// <summary>
		/// Each caption label with its untranslated key, so OnCultureChanged can translate the text
		/// again.
		/// </summary>
		private readonly List<KeyValuePair<Label, string>> m_captions = new List<KeyValuePair<Label, string>>();
		/// <summary>
		/// Each cabinet control with the property name whose value SetParameter loads into it.
		/// </summary>
		private readonly List<KeyValuePair<CabinetTextControl, string>> m_cabinets = new List<KeyValuePair<CabinetTextControl, string>>();

		protected FieldEditor(Type illustration)
		{
			m_binder = new FormattedBinder(illustration);
			Controls.Add(m_table);
			// as large as its rows, so the drop-down that holds it (CabinetControl) shows them whole
			AutoSize = true;
			AutoSizeMode = AutoSizeMode.GrowAndShrink;
		}

		private Label Row(Control input, string caption, Label unit)
		{
			var label = new Label { AutoSize = true, Text = caption };
			// The post-increment returns the old count, so the first row gets index 0 and each
			// call adds a new row.
			int row = m_table.RowCount++;
			m_table.Controls.Add(label, 0, row);
			m_table.Controls.Add(input, 1, row);
			m_table.Controls.Add(unit, 2, row);
			m_captions.Add(new KeyValuePair<Label, string>(label, caption));
			// The new caption is translated at once instead of waiting for the next culture
			// change.
			OnCultureChanged();
			return unit;
		}

		/// <summary>A number row; values below min are refused.</summary>
		protected DoubleBox AddNumber(string property, string caption, string format = "currency", double min = double.MinValue)
		{
			// The default min of double.MinValue refuses no value; EditorDreieckRest and
			// EditorUniform pass 0 to refuse negative values.
			var box = new DoubleBox { MinValue = min, TextAlign = HorizontalAlignment.Right };
			m_binder.AddBinding(box, property, Row(box, caption, new Label { AutoSize = true }), format);
			return box;
		}

		/// <summary>A row editing the cabinet held in the property.</summary>
		protected void AddCabinet(string property, string caption)
		{
			var ctl = new CabinetTextControl { Width = 100 };
			Row(ctl, caption, new Label { AutoSize = true });
			m_cabinets.Add(new KeyValuePair<CabinetTextControl, string>(ctl, property));
		}

		public override void OnCultureChanged()
		{
			// With no translator the captions keep whatever text they have, which for new rows is
			// the key itself.
			ILocalizeString s = Evdavik.Services._CentralServices.Translator(Central.Instance);
			if (s != null)
				foreach (var c in m_captions)
					c.Key.Text = s[c.Value];
		}

		public override void SetParameter(Illustration value, INumberFormatCluster nfc)
		{
			// The base call runs first; then cabinet rows, which the binder does not cover, are
			// filled from the value.
			base.SetParameter(value, nfc);
			foreach (var c in m_cabinets)
			{
				c.Key.NumberFormatCluster = nfc;
				// The property is looked up on the runtime type of value, so a subclass of the
				// illustration type works as well.
				c.Key.Cabinet = (Cabinet)value.GetType().GetProperty(c.Value).GetValue(value, null);
			}
		}
	}

	public class EditorFix : FieldEditor
	{
		public EditorFix() : base(typeof(IllustrateFix)) { AddNumber("hoehe", "Szenario.Fix.Hoehe"); }
	}

	public class EditorDreieck : FieldEditor
	{
		/// <summary>
		/// The protected constructor lets EditorDreieckRest bind the same Min, Mod and Max rows to
		/// its own illustration type.
		/// </summary>
		public EditorDreieck() : this(typeof(IllustrateDreieck)) { }
		protected EditorDreieck(Type t) : base(t)
		{
			AddNumber("Min", "Szenario.Dreieck.Min");
			AddNumber("Mod", "Szenario.Dreieck.Mod");
			AddNumber("Max", "Szenario.Dreieck.Max");
		}
	}

	public class EditorDreieckRest : EditorDreieck
	{
		/// <summary>
		/// The base constructor adds Min, Mod and Max first, so Rest becomes the fourth row; it is
		/// a percentage and negative values are refused.
		/// </summary>
		public EditorDreieckRest() : base(typeof(IllustrateDreieckRest)) { AddNumber("Rest", "Szenario.Dreieck.Rest", "percent", 0); }
	}

	public class EditorUniform : FieldEditor
	{
		public EditorUniform() : base(typeof(IllustrateUniform))
		{
			AddNumber("hoehe", "Szenario.Normal.EW");
			AddNumber("AbsStdAbw", "Szenario.Streuung", "currency", 0);
			AddNumber("Min", "Szenario.Dreieck.Min");
			AddNumber("Max", "Szenario.Dreieck.Max");
		}
	}

	public class EditorMetaDreieck : FieldEditor
	{
		public EditorMetaDreieck() : base(typeof(VerteilungMetaDreieck))
		{
			AddCabinet("Min", "Szenario.Dreieck.Min");
			AddCabinet("Mod", "Szenario.Dreieck.Mod");
			AddCabinet("Max", "Szenario.Dreieck.Max");
		}
	}

	/// <summary>Mean and absolute deviation of the meta normal and meta lognormal distributions.</summary>
	public class EditorMetaLogNormal : FieldEditor
	{
		public EditorMetaLogNormal() : this(typeof(VerteilungMetaNormal)) { }
		/// <summary>
		/// EditorMetaParetoNormal passes its own type here and gets the mean and deviation rows
		/// before its two extra rows.
		/// </summary>
		protected EditorMetaLogNormal(Type t) : base(t)
		{
			AddCabinet("ew", "Szenario.Normal.EW");
			AddCabinet("DevAbsolute", "Szenario.Normal.StdAbw");
		}
	}

	public class EditorMetaParetoNormal : EditorMetaLogNormal
	{
		public EditorMetaParetoNormal() : base(typeof(VerteilungMetaParetoNormal))
		{
			AddCabinet("grenze", "Szenario.Pareto.Grenze");
			AddCabinet("potenz", "Szenario.Pareto.Exponent");
		}
	}
}
