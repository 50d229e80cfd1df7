/*
 * Holds one correlation result for XmlSerializer, which writes coefficient through the string
 * property r and rankcoefficient as rank; it can also be built from an XmlNode that uses either
 * long or short attribute names. Equality matches Name ignoring case and compares both
 * coefficients with Eq. The hash leaves the coefficients out, so values equal within Eq's
 * tolerance still share a hash.
 */
namespace Evdavik.DropZone;

using System;
using System.Diagnostics;
using System.Globalization;
using System.Xml;
using System.Xml.Serialization;

[DebuggerDisplay("Correlation to {Name} r={coefficient} rank={rankcoefficient} det={determination}")]
public class Correlation : IEquatable<Correlation>
{
    [XmlAttribute]
    public string Name { get; set; }

    [XmlAttribute]
    public int period { get; set; }

    [XmlAttribute]
    public int alt { get; set; }

	[XmlIgnore]
    public double coefficient { get; set; }

	/// <summary>
	/// the string version of coefficient which is serialized
	/// </summary>
    [XmlAttribute("r")]
    public string _coefficient
    {
        get
        {
            // A NaN coefficient yields null, so the r attribute is left out when writing; NaN is
            // also passed as the fallback when reading.
            if (!Double.IsNaN(coefficient))
                return coefficient.ToString(NumberFormatInfo.InvariantInfo);

            return null;
        }
        set { coefficient = XmlReadHelper.ConvertToDouble(value, Double.NaN); }
    }

	/// <summary>
	/// determination = Pow(coefficient,2), keeping the sign of coefficient
	/// </summary>
	[XmlIgnore]
	public double? determination
	{
		get
		{
			// Squaring drops the sign, so it is put back: -0.5 gives 0.25 * -1 = -0.25. A NaN
			// coefficient gives NaN, never null.
			double preserveSign = 1;
			if (coefficient < 0)
				preserveSign = -1;

			return coefficient * coefficient * preserveSign;
		}
	}

    [XmlAttribute("rank")]
    public double rankcoefficient { get; set; }

	/// <summary>
	/// Needed for XmlSerializer
	/// </summary>
	public Correlation() { }

	public Correlation(string Name, int period, int alternative, double coefficient)
    {
        this.Name = Name;
        this.period = period;
        this.alt = alternative;
        this.coefficient = coefficient;
    }

	public Correlation(XmlNode xc)
	{
		this.Name = xc.Attributes["Name"]?.Value;
		// The period is read from the year attribute.
		this.period = xc.Attributes["year"].ToInt();
		this.alt = xc.Attributes["alt"].ToInt();
		// The long attribute names are tried first, then the short serialized ones.
		this.coefficient = (xc.Attributes["coefficient"] ?? xc.Attributes["r"]).ToDouble();
		this.rankcoefficient = (xc.Attributes["rankcoefficient"] ?? xc.Attributes["rank"]).ToDouble();
	}

	public bool Equals(Correlation c)
	{
		if (c == null)
			return false;

		return
			String.Equals(Name, c.Name, StringComparison.OrdinalIgnoreCase)
			&& period == c.period
			&& alt == c.alt
			&& coefficient.Eq(c.coefficient)
			&& rankcoefficient.Eq(c.rankcoefficient);
	}

	public override bool Equals(object obj)
	{
		return Equals(obj as Correlation);
	}

	public override int GetHashCode()
	{
		// Example: period 3 and alt 1 give 0x300 | 0x10000, OR'd with the case-insensitive hash of
		// the name.
		return (Name == null ? 0 : StringComparer.OrdinalIgnoreCase.GetHashCode(Name)) | (period << 8) | (alt << 16);
	}
}
