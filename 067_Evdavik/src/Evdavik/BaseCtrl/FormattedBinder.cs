using System;
using System.Collections.Generic;
using System.Reflection;
using System.Windows.Forms;
using Evdavik.BaseCtrl;
using Evdavik.Formatting;

namespace teldarel.common
{
	/// <summary>
	/// Binds number boxes to the (double) properties of a data object by name, each with a named format of a
	/// number format cluster whose unit is shown in a label: setting DataSource shows the values, a validated
	/// box writes its value back.
	/// </summary>
	public class FormattedBinder
	{
		public class Binding
		{
			public Control targetControl;
			public string property;
			public Control unitControl;
			public string formatName;
			public INumberConvertible<double> NumberFormat;
			internal MemberInfo member;
		}

		readonly Type m_type;
		object m_source;
		public List<Binding> Bindings { get; } = new List<Binding>();

		public FormattedBinder(Type dataType) { m_type = dataType; }

		public void AddBinding(Control target, string property, Control unit, string format)
		{
			const BindingFlags flags = BindingFlags.Public | BindingFlags.Instance | BindingFlags.IgnoreCase;
			var b = new Binding
			{
				targetControl = target, property = property, unitControl = unit, formatName = format,
				member = (MemberInfo)m_type.GetProperty(property, flags) ?? m_type.GetField(property, flags),
			};
			if (b.member == null) throw new ArgumentException($"{m_type.Name} has no member {property}", nameof(property));
			Bindings.Add(b);
			if (target is DoubleBox db) db.ValueValidated += v => Write(b, v);
			else target.Validated += (s, e) => Write(b, target.Text);
		}

		/// <summary>Takes each binding's format from the cluster and shows its unit.</summary>
		public void SetFormats(INumberFormatCluster nfc)
		{
			foreach (Binding b in Bindings)
			{
				b.NumberFormat = nfc?[b.formatName];
				if (b.targetControl is DoubleBox db) db.NumberFormat = b.NumberFormat;
				if (b.unitControl != null && b.NumberFormat is currency c) b.unitControl.Text = c.exponenttext + c.text;
			}
			if (m_source != null) Refresh();
		}

		public object DataSource
		{
			get => m_source;
			set
			{
				m_source = value;
				Refresh();
			}
		}

		public void Refresh()
		{
			if (m_source == null) return;
			foreach (Binding b in Bindings)
			{
				object v = b.member is PropertyInfo p ? p.GetValue(m_source, null) : ((FieldInfo)b.member).GetValue(m_source);
				if (b.targetControl is DoubleBox db) db.SetDoubleValue(v == null ? double.NaN : Convert.ToDouble(v));
				else b.targetControl.Text = Convert.ToString(v);
			}
		}

		void Write(Binding b, object value)
		{
			if (m_source == null) return;
			Type t = b.member is PropertyInfo p ? p.PropertyType : ((FieldInfo)b.member).FieldType;
			object v = Convert.ChangeType(value, Nullable.GetUnderlyingType(t) ?? t);
			if (b.member is PropertyInfo pi) pi.SetValue(m_source, v, null);
			else ((FieldInfo)b.member).SetValue(m_source, v);
		}
	}
}
