using System.Xml.Serialization;

namespace Evdavik.TimeSeries
{
	/// <summary>
	/// Definition of a risk factor as read from the factor list (or entered by the user): id,
	/// group, label and optional bounds; the bounds give the limiting process of the factor.
	/// </summary>
	[XmlType("RFDef")]
	public class RFDef : ITSDef
	{
		/// <summary>group of the building land values (Bodenrichtwerte)</summary>
		public const string BRW = "BRW";
		/// <summary>member shown in lists</summary>
		public const string DisplayMember = "label";

		[XmlAttribute("id")]
		public string m_id;

		[XmlIgnore]
		public string ID { get => m_id; set => m_id = value; }

		[XmlAttribute]
		public string group { get; set; }

		[XmlAttribute]
		public string label { get; set; }

		[XmlIgnore]
		public double? MaxValue { get; set; }
		[XmlIgnore]
		public double? MinValue { get; set; }

		[XmlAttribute("max")]
		public string __max { get => MaxValue?.ToString(System.Globalization.CultureInfo.InvariantCulture); set => MaxValue = string.IsNullOrEmpty(value) ? (double?)null : double.Parse(value, System.Globalization.CultureInfo.InvariantCulture); }
		[XmlAttribute("min")]
		public string __min { get => MinValue?.ToString(System.Globalization.CultureInfo.InvariantCulture); set => MinValue = string.IsNullOrEmpty(value) ? (double?)null : double.Parse(value, System.Globalization.CultureInfo.InvariantCulture); }

		[XmlIgnore]
		public RFLimits Limits
		{
			get
			{
				if (MinValue.HasValue && MaxValue.HasValue) return new RFLimitsMinMax(MinValue.Value, MaxValue.Value);
				if (MinValue.HasValue) return new RFLimitsMin(MinValue.Value);
				if (MaxValue.HasValue) return new RFLimitsMax(MaxValue.Value);
				return new RFLimitUnlimited();
			}
		}

		public RFDef CreateCopy() => (RFDef)MemberwiseClone();

		public override string ToString() => label ?? m_id;
	}
}
