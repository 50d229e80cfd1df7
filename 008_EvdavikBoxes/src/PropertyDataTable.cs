/*
 * Maps the writeable properties of a PropertyProvider onto a one-row DataTable so WinForms
 * controls can bind to them, and keeps both sides in sync. PropertyBindingManager builds one
 * control per input line, chosen by data type and the "format" attribute, and later binds each one
 * to the table's BindingSource, with currency and percent values passed through a NumberFormatter.
 * Controls must be created before SetDataSource, which binds only the items recorded so far;
 * SetObject then loads a provider, and the m_setting flag stops a copy in one direction from
 * echoing back. TemplateFormatter and LabelFormatter let string.Format insert a property's
 * localized label or current value, and EnumControl builds combo boxes from per-language label
 * lists.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Data;
using System.Windows.Forms;
using Evdavik.Properties;
using System.Globalization;
using teldarel.common;
using RTFEditor;
using Evdavik.Aggr;
using Evdavik.Algebra.Attributes;
using Evdavik.Attachments;


namespace Evdavik.Boxes
{
    /// <summary>
    /// Holds one row whose columns mirror the writeable template properties; row edits flow to the
    /// current PropertyProvider and provider changes flow back into the row.
    /// </summary>
    public class PropertyDataTable
    {
        /// <summary>
        /// Raised before a row edit is written to the provider; returning true marks the edit
        /// handled and skips the default set_Value write-back.
        /// </summary>
        public delegate bool DataColumnChangedHandler(string ColumnName, PropertyProvider obj, DataRow row);
        public event DataColumnChangedHandler DataColumnChanged;


        private BindingSource m_source;
        private DataTable m_data;
        private DataRow m_row;
        private PropertyProvider m_object;
        private ProviderTemplate m_template;
        private PropertyBindingManager m_manager;
        /// <summary>
        /// True while values are copied between provider and row; both change handlers check it so
        /// one copy does not trigger the opposite copy.
        /// </summary>
        protected bool m_setting;
        /// <summary>
        /// Read-only properties get no column, so they can be neither bound nor edited through the
        /// table. The single row added here stays the only row, so the BindingSource's current item
        /// is always that row.
        /// </summary>
        public PropertyDataTable(ProviderTemplate template)
        {
            m_data = new DataTable("temp");
            m_manager = new PropertyBindingManager(template);

            foreach (PropertyValueTemplate pt in template.GetTemplates())
            {
                if (pt.Writeable)
                {
                    DataColumn dc = new DataColumn(pt.Name, pt.DataType);
                    m_data.Columns.Add(dc);
                }
            }

            m_row = m_data.NewRow();
            m_data.Rows.Add(m_row);
            m_data.ColumnChanged += new DataColumnChangeEventHandler(OnDataColumnChanged);

            m_source = new BindingSource(m_data, string.Empty);

            m_template = template;
        }
        /// <summary>
        /// A new formatter is built on each read and bound to whichever provider SetObject set
        /// last, so "V" formats read that provider's current values.
        /// </summary>
        public TemplateFormatter Formatter
        {
            get
            {
                TemplateFormatter tf = new TemplateFormatter(m_template);
                tf.pp = m_object;
                return tf;
            }
        }
        public ProviderTemplate Template
        {
            get
            {
                return m_template;
            }
        }
        public PropertyBindingManager Manager
        {
            get
            {
                return m_manager;
            }
        }
        public BindingSource DataSource
        {
            get
            {
                return m_source;
            }
        }
        /// <summary>
        /// Binds every control the manager has created so far to this table's BindingSource;
        /// controls created after this call stay unbound.
        /// </summary>
        public void SetDataSource()
        {
            Manager.SetDataSource(DataSource);
        }
        /// <summary>
        /// Detaches from the previous provider, loads the new one's writeable values into the row,
        /// then subscribes, so only one provider feeds the row at a time. m_setting is held for the
        /// whole copy so OnDataColumnChanged does not write each loaded value straight back, and it
        /// is cleared in finally even if a getter throws.
        /// </summary>
        public void SetObject(PropertyProvider pp)
        {
            m_setting = true;
            try
            {
                if (m_object != null)
                {
                    m_object.PropertyChanged -= this.OnPropertyChanged;
                }

                m_object = pp;

                foreach (PropertyValueTemplate pt in m_template.GetTemplates())
                {
                    if (pt.Writeable)
                    {
                        object val = pt.get_Value(m_object);
                        // A DataColumn of a value type or string cannot take null from a binding,
                        // so a default is put in its place. For a missing DateTime that default is
                        // the current time.
                        if(val == null && (pt.DataType.IsValueType || pt.DataType == typeof(string)))
                        {
                            switch (Type.GetTypeCode(pt.DataType))
                            {
                                case TypeCode.DateTime:
                                    val = DateTime.Now;
                                    break;

                                case TypeCode.String:
                                    val = string.Empty;
                                    break;

                                case TypeCode.Boolean:
                                    val = false;
                                    break;

                                default:
                                    // Other value types get the converter's value for "0", such as
                                    // 0 for int or 0.0 for double.
                                    val = System.ComponentModel.TypeDescriptor.GetConverter(pt.DataType).ConvertFromInvariantString("0");
                                    break;
                            }
                        }
                        m_row[pt.Name] = val;
                    }
                }

                m_object = pp;
                m_object.PropertyChanged += new PropertyProvider.PropertyChangedDelegate(OnPropertyChanged);

                // Makes bound controls re-read the row, which now holds the new provider's values.
                m_source.ResetCurrentItem();
            }
            finally
            {
                m_setting = false;
            }
        }
        /// <summary>
        /// Copies a provider change into the row only for properties that have a column and only
        /// when the value differs, with null stored as DBNull. For example, changing Name from "A"
        /// to "B" updates the row and refreshes controls, while raising "B" again does nothing.
        /// </summary>
        private void OnPropertyChanged(PropertyProvider sender, string propertyname, object oldvalue, object newvalue)
        {
            if (!m_setting)
            {
                try
                {
                    if (m_data.Columns.Contains(propertyname) && !object.Equals(newvalue ?? DBNull.Value, m_row[propertyname]))
                    {
                        // Set so the row write below does not run back into set_Value through
                        // OnDataColumnChanged.
                        m_setting = true;
                        m_row[propertyname] = newvalue ?? DBNull.Value;
                        m_source.ResetCurrentItem();
                    }
                }
                finally
                {
                    m_setting = false;
                }
            }
        }
        /// <summary>
        /// Writes a user edit from the row into the provider through the template's setter, unless
        /// the change came from SetObject or OnPropertyChanged, or a DataColumnChanged subscriber
        /// returned true.
        /// </summary>
        protected virtual void OnDataColumnChanged(object sender, DataColumnChangeEventArgs e)
        {
            if (!m_setting)
            {
                if (DataColumnChanged != null)
                {
                    if (DataColumnChanged(e.Column.ColumnName, m_object, m_row))
                        return;
                }

                PropertyValueTemplate ptemp = m_template.GetTemplate(e.Column.ColumnName);
                if (ptemp != null)
                {
                    ptemp.set_Value(m_object, m_row[ptemp.Name]);
                }
            }
        }
    }
    public class BoxCaptionArgs
    {
        public string BoxName;
        public bool Handled;

        public string Caption;
        public bool Collapsed;
        public TemplateFormatter formatter;
    }
    /// <summary>
    /// Returns the same LabelFormatter whatever type string.Format asks for, and that formatter
    /// reads tmpl and pp back from this object. Example: string.Format(formatter, "{0:L}: {0:V}",
    /// "Price") yields the property's localized label followed by its current value.
    /// </summary>
    public class TemplateFormatter : IFormatProvider
    {
        private LabelFormatter m_cf;
        public ProviderTemplate tmpl;
        public PropertyProvider pp;

        public TemplateFormatter(ProviderTemplate tmpl)
        {
			m_cf = new LabelFormatter("L");
			this.tmpl = tmpl;
		}
		object IFormatProvider.GetFormat(Type formatType)
		{
			return m_cf;
		}
	}
	public class LabelFormatter : ICustomFormatter
	{
		protected string m_defaultformatter;

		public LabelFormatter(string defaultformatter)
		{
			m_defaultformatter = defaultformatter;
		}
		/// <summary>
		/// A null format, as in "{0}", falls back to the constructor's default, which is "L" for
		/// TemplateFormatter. "L" and "V" treat arg as a property name and need formatProvider to
		/// be a TemplateFormatter, and an unknown name throws InvalidOperationException. Any other
		/// format returns arg.ToString().
		/// </summary>
		string ICustomFormatter.Format(string format1, object arg, IFormatProvider formatProvider)
		{
			if (format1 == null)
				format1 = m_defaultformatter;

			PropertyValueTemplate pvalue;
			switch (format1)
			{
				case "L":
					pvalue = ((TemplateFormatter)formatProvider).tmpl.GetTemplate(arg.ToString());
                    if (pvalue == null)
                    {
                        throw new InvalidOperationException(string.Format("member {0} not found", arg));
                    }

                    // French and English pick their own label; every other UI language gets the
                    // German label.
                    switch (Central.Instance.Get<IResourceCulture>(Sole.Resources).Culture.TwoLetterISOLanguageName.ToLower())
                    {
                        case "fr":
                            return CultureAttributes.LangFr(pvalue);
                        case "en":
                            return CultureAttributes.LangEn(pvalue);
                        default:
                            return CultureAttributes.LangDe(pvalue);
                    }
                case "V":
					pvalue = ((TemplateFormatter)formatProvider).tmpl.GetTemplate(arg.ToString());
                    if (pvalue != null)
                    {
                        if (((TemplateFormatter)formatProvider).pp == null)
                        {
                            throw new InvalidOperationException("PropertyProvider of TemplateFormatter not set");
                        }
                        object value = pvalue.get_Value(((TemplateFormatter)formatProvider).pp);
                        // A null value prints as an empty string.
                        return value == null ? string.Empty : value.ToString();
                    }
                    throw new InvalidOperationException(string.Format("member {0} not found", arg));

                default:
					return arg.ToString();
            }
        }
    }
    /// <summary>
    /// Describes one control-to-column binding: DataProperty names the table column,
    /// ControlProperty names the control member, and FormatString "c" or "p" attaches the currency
    /// or percent handlers.
    /// </summary>
    public class PropertyBindingInformation
    {
        public string DataProperty;
        public string FormatString;

        public System.Windows.Forms.Control Control;
        public string ControlProperty;
    }
    /// <summary>
    /// Keeps the created controls in creation order; SetDataSource and InternalFormatChange both
    /// walk this list.
    /// </summary>
    public class PropertyBindingManager
    {
        public delegate void CreateControlHandler(PropertyBindingInformation pbi, PropertyValueTemplate pvt);
        public event CreateControlHandler CreateControl;

        protected List<PropertyBindingInformation> m_items;
        protected ProviderTemplate m_template;
        protected NumberFormatter m_provider;

        public PropertyBindingManager(ProviderTemplate template)
        {
            m_template = template;
            m_items = new List<PropertyBindingInformation>();
        }
        /// <summary>
        /// Returns the first recorded control whose Name matches, ignoring case, or null; entries
        /// without a control are skipped.
        /// </summary>
        public Control FindControl(string name)
        {
            for (int i = 0; i < m_items.Count; i++)
            {
                if (m_items[i].Control != null)
                {
                    if (string.Equals(m_items[i].Control.Name, name, StringComparison.OrdinalIgnoreCase))
                    {
                        return m_items[i].Control;
                    }
                }
            }
            return null;
        }
        /// <summary>
        /// Defaults to binding "Text" on the member named by the line. A CreateControl subscriber
        /// may fill pbi.Control first, and only if it stays null is a control chosen here, by data
        /// type and then by the "format" attribute. Example: a double member with format "percent"
        /// gets a TextBoxUnitControl showing "%", bound on "Content" with FormatString "p". Each
        /// result is recorded, even for a member the template does not know.
        /// </summary>
        public PropertyBindingInformation CreateInputControl(InputLine line)
		{
			PropertyValueTemplate pvl = m_template.GetTemplate(line.membername);

			PropertyBindingInformation pbi = new PropertyBindingInformation();

			pbi.DataProperty = line.membername;
			pbi.ControlProperty = "Text";

            // noch mal einen sneak peek in die Control-Werkzeugkiste
            if (CreateControl != null)
            {
                CreateControl(pbi, pvl);
            }

            if (pbi.Control == null)
            {
                AttrID<Prop, string> formatattr = new AttrID<Prop, string>("format");
                AttrID<Prop, string> unitattr = new AttrID<Prop, string>("unit");
                AttrID<Prop, string> enumattr = new AttrID<Prop, string>("enum");


                // A member with no template gets a plain text box bound on Text.
                if (pvl == null)
                {
                    pbi.Control = new TextBox();
                }
                else
                {
                    if (pvl.DataType == typeof(string))
                    {
                        if (pvl.GetAttribute(formatattr) == "rtf")
                        {
                            pbi.Control = new RTFEditor.RTFEditor();
                            pbi.ControlProperty = "Rtf";
                        }
                        else if (pvl.GetAttribute(formatattr) == "att")
                        {
                            pbi.Control = AttControl.CreateControl();
                            pbi.ControlProperty = "Attachments";
                        }
                        else
                        {
                            pbi.Control = new TextBox();
                        }

                        // Docking applies only to the string-typed controls.
                        pbi.Control.Dock = DockStyle.Fill;
                    }
                    else if (pvl.DataType == typeof(bool))
                    {
                        pbi.Control = new CheckBox();
                        pbi.ControlProperty = "Checked";
                    }
                    else if (pvl.DataType == typeof(DateTime))
                    {
                        pbi.Control = new DateTimePicker();
                        pbi.ControlProperty = "Value";
                    }
                    else if (pvl.GetAttribute(formatattr) == "unitless")
                    {
                        pbi.Control = new TextBox();
                    }
                    else if (pvl.GetAttribute(formatattr) == "percent")
                    {
                        TextBoxUnitControl tun = new TextBoxUnitControl();
                        tun.Unit = "%";
                        pbi.FormatString = "p";
                        pbi.Control = tun;
                        pbi.ControlProperty = "Content";
                    }
                    else if (pvl.GetAttribute(formatattr) == "currency")
                    {
                        TextBoxUnitControl tc = new TextBoxUnitControl();
                        // InternalFormatChange replaces this unit with the NumberFormatter's
                        // currency text once a provider is set.
                        tc.Unit = "€";
                        pbi.Control = tc;
                        pbi.FormatString = "c";
                        pbi.ControlProperty = "Content";
                    }
                    else if (pvl.GetAttribute(formatattr) == "custom")
                    {
                        TextBoxUnitControl tu = new TextBoxUnitControl();
                        // The unit text comes from the member's "unit" attribute.
                        tu.Unit = pvl.GetAttribute(unitattr);
                        pbi.Control = tu;
                        pbi.ControlProperty = "Content";
                    }
                    else if (pvl.GetAttribute(formatattr) == "enum")
                    {
                        pbi.Control = EnumControl.CreateControl(pvl.GetAttribute(enumattr));
                        pbi.ControlProperty = "SelectedValue";
                    }
                    else
                    {
                        pbi.Control = new TextBox();
                    }
                }
            }

			m_items.Add(pbi);
			return pbi;
		}
		/// <summary>
		/// Adds one Binding per recorded item that has both property names, attaching format and
		/// parse handlers only for "c" and "p". If a NumberFormatter is already set, the values are
		/// redrawn with its formats straight away.
		/// </summary>
		public void SetDataSource(object DataSource)
		{
			foreach (PropertyBindingInformation pbi in m_items)
			{
				if (!string.IsNullOrEmpty(pbi.ControlProperty) && !string.IsNullOrEmpty(pbi.DataProperty))
				{
					Binding b = new Binding(pbi.ControlProperty, DataSource, pbi.DataProperty);
					// A null control value is written to the source as null.
					b.DataSourceNullValue = null;
					if (pbi.FormatString == "c")
					{
						b.Format += new ConvertEventHandler(OnFormatCurrency);
						b.Parse += new ConvertEventHandler(OnParseCurrency);
					}
					if (pbi.FormatString == "p")
					{
						b.Format += new ConvertEventHandler(OnFormatPercent);
						b.Parse += new ConvertEventHandler(OnParsePercent);
					}
					pbi.Control.DataBindings.Add(b);
				}
			}
			if (m_provider != null)
			{
				this.InternalFormatChange();
			}
		}
		/// <summary>
		/// Moves the NumberFormats change subscription from the old provider to the new one and
		/// reformats at once. Passing the current provider again does nothing, and passing null
		/// only unsubscribes.
		/// </summary>
		public void SetFormatProvider(NumberFormatter provider)
		{
			if (m_provider != provider)
			{
				if (m_provider != null)
				{
					m_provider.NumberFormats.PropertyChanged -= this.OnFormatChanged;
				}
				m_provider = provider;
				if (m_provider != null)
				{
					m_provider.NumberFormats.PropertyChanged += new System.ComponentModel.PropertyChangedEventHandler(this.OnFormatChanged);
					InternalFormatChange();
				}
			}
		}
		protected void OnFormatChanged(object sender, System.ComponentModel.PropertyChangedEventArgs args)
		{
			this.InternalFormatChange();
		}
		/// <summary>
		/// For items with a FormatString, each binding writes the control's value to the source and
		/// reads it back, so the Format handler renders it again with the current number formats.
		/// Currency unit controls also take their unit text from the provider, so m_provider must
		/// be set whenever this runs.
		/// </summary>
		protected void InternalFormatChange()
		{
			foreach (PropertyBindingInformation pbi in m_items)
			{
				if (!string.IsNullOrEmpty(pbi.ControlProperty) && !string.IsNullOrEmpty(pbi.DataProperty) && !string.IsNullOrEmpty(pbi.FormatString))
				{
					foreach (Binding b in pbi.Control.DataBindings)
					{
						b.WriteValue();
						b.ReadValue();
					}
					if (pbi.FormatString.ToUpper() == "C" && pbi.Control is TextBoxUnitControl)
                    {
                        (pbi.Control as TextBoxUnitControl).Unit = m_provider.NumberFormats.currency.exponenttext + m_provider.NumberFormats.currency.text;
					}
				}
			}
		}
		/// <summary>
		/// These handlers need m_provider set; Format casts the column value straight to double and
		/// Parse casts the control value to string.
		/// </summary>
		protected void OnFormatCurrency(object sender, ConvertEventArgs args)
		{
			args.Value = m_provider.NumberFormats.currency.FormatOhneWaehrung((double)args.Value);
		}
		protected void OnFormatPercent(object sender, ConvertEventArgs args)
		{
			args.Value = m_provider.NumberFormats.percent.FormatOhneWaehrung((double)args.Value);
		}
		protected void OnParseCurrency(object sender, ConvertEventArgs args)
		{
			args.Value = m_provider.NumberFormats.currency.Parse((string)args.Value);
		}
		protected void OnParsePercent(object sender, ConvertEventArgs args)
		{
			args.Value = m_provider.NumberFormats.percent.Parse((string)args.Value);
		}
	}
	public static class EnumControl
    {
        /// <summary>
        /// Key under which the language-change subscription is registered with Central.
        /// </summary>
        private static object innerID = "Evdavik.Boxes.EnumControl";
        /// <summary>
        /// Tables are cached per format string for the life of the process and shared by every
        /// combo box built from that string.
        /// </summary>
        private static Dictionary<string, DataTable> m_tables = new Dictionary<string, DataTable>();

        /// <summary>
        /// Each format string gets one static table, filled on its first call; every combo box gets
        /// its own view of it, so it keeps its own selection. A format like
        /// "de:1=Eins,2=Zwei;en:1=One,2=Two" gives one entry per language; an entry without a colon
        /// is stored under "default". A repeated language key throws from Dictionary.Add.
        /// </summary>
        public static ComboBox CreateControl(string format)
        {
            DataTable dt;
            if(!m_tables.TryGetValue(format, out dt))
            {
                dt = new DataTable();
                m_tables.Add(format, dt);
                dt.Columns.Add("Index", typeof(int));
                dt.Columns.Add("Label", typeof(string));

                var m_labels = new Dictionary<string, string>(StringComparer.InvariantCultureIgnoreCase);
                string[] items = format.Split(new char[] {';' });
                foreach (var item in items)
                {
                    var iparts = item.Split(':');
                    if(iparts.Length == 1)
                    {
                        m_labels.Add("default", iparts[0]);
                    }
                    else if (iparts.Length == 2)
                    {
                        m_labels.Add(iparts[0], iparts[1]);
                    }
                }

                EnumControl.ChangeLanguage(dt, m_labels);

                // Only a format with more than one language entry subscribes to language changes;
                // the callback relabels the shared table, so every combo box on it follows.
                if(m_labels.Count>1)
                    Central.Instance.Subscribe(innerID, Sole.Resources.ID, (ICentralServiceProvider provider, IDType<Central> id) =>
                    {
                        EnumControl.ChangeLanguage(dt, m_labels);
                    });
            }

            return new ComboBox
            {
                DropDownStyle = ComboBoxStyle.DropDownList,
                DataSource = new DataView(dt),
                ValueMember = "Index",
                DisplayMember = "Label"
            };
        }
        /// <summary>
        /// Picks the label list for the current two-letter language, matched ignoring case, or else
        /// the first entry the dictionary enumerates, and merges it into the table. Each
        /// "index=label" pair updates the row with that index or adds a new one. Rows missing from
        /// the new list keep their old label, and pairs without exactly one "=" or with a
        /// non-numeric index are skipped.
        /// </summary>
        private static void ChangeLanguage(DataTable dt, Dictionary<string, string> m_labels)
        {
            string activelabel;

            string culturecode = Central.Instance.Get<IResourceCulture>(Sole.Resources).Culture.TwoLetterISOLanguageName;
            if (m_labels.ContainsKey(culturecode))
            {
                activelabel = m_labels[culturecode];
            }
            else
            {
                activelabel = m_labels.First().Value;
            }

            string[] pairs = activelabel.Split(new char[] { ',' });
            foreach (string p in pairs)
            {
                string[] v = p.Split('=');
                if (v != null && v.Length == 2)
                {
                    double index;
                    if (double.TryParse(v[0],NumberStyles.Number,NumberFormatInfo.InvariantInfo, out index))
                    {
                        // The parsed index is floored before it is compared with the int Index
                        // column.
                        var q = from DataRow x in dt.Rows where ((int)x["index"]) == ((int)Math.Floor(index)) select x;
                        if(q.Count()==0)
                        {
                            DataRow row = dt.NewRow();
                            row["Index"] = index;
                            row["Label"] = v[1].Trim();
                            dt.Rows.Add(row);
                        }
                        else
                        {
                            q.First()["Label"] = (v[1].Trim());
                        }

                    }
                }
            }


        }
    }
    /// <summary>
    /// Builds the attachment editor used for string members with format "att", at a fixed height of
    /// 60.
    /// </summary>
    public static class AttControl
    {
        public static AttachmentControl CreateControl()
        {
            return new AttachmentControl()
            {
                Height = 60
            };
        }
    }
}
