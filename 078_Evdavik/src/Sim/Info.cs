/*
 * Holds the timing figures of a simulation run and the stored form of one named result.
 * Performance formats its timings as a text table and exposes that text line by line for XML.
 * Result builds itself from an XmlElement in one constructor and writes the same element and
 * attribute names back in WriteXml. WriteName supplies the name, period and alternative attributes
 * used by both write methods. EqualResult pairs a result with a group number and a member name.
 */
using System.Xml.Serialization;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Xml;
using Evdavik.Documents;
using Evdavik.DropZone;
using Evdavik.Sim;

namespace Evdavik.Sim
{
	[Serializable]
	public class Performance
	{
		/// <summary>
		/// Initialization usually the generation of the Result templates
		/// </summary>
		public double Initial
		{
			get;
			set;
		}

		/// <summary>
		/// total time needed for simulation
		/// </summary>
		public double Simulation
		{
			get;
			set;
		}

		/// <summary>
		/// total time needed for analysis (inside simulation)
		/// </summary>
		public double Analyse
		{
			get;
			set;
		}

		/// <summary>
		/// total time of run
		/// </summary>
		public double Total
		{
			get;
			set;
		}

		/// <summary>
		/// time per loop
		/// </summary>
		public double PerLoop
		{
			get;
			set;
		}

		/// <summary>
		/// time per quantil
		/// </summary>
		public double PerQuantil
		{
			get;
			set;
		}

		/// <summary>
		/// number of loops
		/// </summary>
		public int Loops
		{
			get;
			set;
		}

		/// <summary>
		/// confidence levels
		/// </summary>
		public int Quantile
		{
			get;
			set;
		}

		/// <summary>
		/// number of periods
		/// </summary>
		public int Periods
		{
			get;
			set;
		}

		/// <summary>
		/// number of alternatives
		/// </summary>
		public int Alternativen
		{
			get;
			set;
		}

		public int Threads
		{
			get;
			set;
		}

		public int WaitTime
		{
			get;
			set;
		}

		/// <summary>
		/// The share columns divide by Total in double arithmetic, so a Total of zero prints NaN or
		/// infinity instead of throwing.
		/// </summary>
		public override string ToString()
		{
			var b = new StringBuilder();
			b.AppendLine("in Mikrosekunden:");
			b.AppendLine($"Initial     :{Initial,12:#,##0.0}={Initial / Total,5:0.0%}");
			b.AppendLine($"Simulation  :{Simulation,12:#,##0.0}={Simulation / Total,5:0.0%}");
			b.AppendLine($"Analyse     :{Analyse,12:#,##0.0}={Analyse / Total,5:0.0%}");
			b.AppendLine($"Total       :{Total,12:#,##0.0}");
			b.AppendLine($"Per Loop    :{PerLoop,12:#,##0.0}");
			b.AppendLine($"Per Result  :{PerQuantil,12:#,##0.0}");
			b.AppendLine($"Loops       :{Loops,12:#,##0}");
			b.AppendLine($"Quantile    :{Quantile,12:#,##0}");
			b.AppendLine($"Periods     :{Periods,12:#,##0}");
			b.AppendLine($"Alternatives:{Alternativen,12:#,##0}");
			b.AppendLine($"Threads     :{Threads,12:#,##0}");
			return b.ToString();
		}

		/// <summary>
		/// The getter rebuilds the lines from ToString on every read and drops empty lines. The
		/// setter discards its input, so deserializing never changes the timings.
		/// </summary>
		[XmlElement("line")]
		public string[] Lines
		{
			get
			{
				return ToString().Split(new[] { Environment.NewLine }, StringSplitOptions.RemoveEmptyEntries);
			}
			set
			{
			}
		}
	}

	[Serializable]
	public class Result : Summary
	{
		public Result()
		{
		}

		public Result(ResultName name)
		{
			Name = name;
		}

		/// <summary>
		/// The base class clones the object under the new name; the result is cast back to Result.
		/// </summary>
		public Result Clone(ResultName newname)
		{
			return (Result)base.Clone((IResultName)newname);
		}

		public ResultName Name
		{
			// The name lives in the inherited m_name field and is cast to ResultName on every
			// read.
			get { return (ResultName)m_name; }
			set { m_name = value; }
		}

		public override string ToString()
		{
			return string.Format("Ergebnis {0} MW={1}", m_name, mw);
		}

		/// <summary>
		/// Reads the element and attribute names that WriteXml(XmlElement) writes.
		/// </summary>
		public Result(XmlElement xv)
		{
			Name = ReadHelper.ToResultName(xv);
			mw = XmlReadHelper.ToDouble(xv.SelectSingleNode("mw"));
			mabw = XmlReadHelper.ToDouble(xv.SelectSingleNode("mabw"));
			regularsamples = XmlReadHelper.ToInt(xv.SelectSingleNode("regularsamples"));
			abortedsamples = XmlReadHelper.ToInt(xv.SelectSingleNode("abortedsamples"));
			ReverseNiveau = XmlReadHelper.ToBool(xv.SelectSingleNode("ReverseNiveau"));
			// The total sample count is computed before the histogram is read, because
			// hist.ReadXml needs it.
			var samples = regularsamples + abortedsamples;
			memory = XmlReadHelper.ToLong(xv.SelectSingleNode("memory"));

			// Each figure type is looked up as a child element named after the enum value. The
			// value comes from its "v" attribute, which is what WriteXml writes, or else from the
			// element text. A missing element leaves that figure unset.
			foreach (ResultFigureType figure in Enum.GetValues(typeof(ResultFigureType)))
			{
				var node = xv.SelectSingleNode(figure.ToString());
				if (node != null)
				{
					var figures = Figures;
					var attr = node.Attributes["v"];
					double value;
					if (attr == null)
					{
						value = XmlReadHelper.ToDouble(node);
					}
					else
					{
						value = XmlReadHelper.ToDouble(attr);
					}
					figures[figure] = value;
				}
			}

			var histnode = xv.SelectSingleNode("Histogram");
			if (histnode != null)
			{
				var hist = new histogram();
				Histogram = hist;
				hist.ReadXml(histnode, samples);
			}

			// The capitalised "Quantil" elements always replace the list; the list is empty when
			// there are none.
			quantile = xv.SelectNodes("Quantil")
			             .Cast<XmlElement>()
			             .Select(x => new Quantil(x))
			             .ToList();

			var corr = xv.SelectNodes("Correlation")
			             .Cast<XmlElement>()
			             .Select(xc => new Correlation(xc))
			             .ToList();
			// Correlations are assigned only when at least one element exists, so an existing
			// value is otherwise kept.
			if (corr.Count > 0)
			{
				correlations = corr;
			}

			// Lowercase "quantil" elements with nested "double" children fill the quantil array.
			// WriteXml never produces these elements, so they can only come from input.
			var values = new List<double>();
			foreach (XmlElement q in xv.SelectNodes("quantil"))
			{
				foreach (XmlElement v in q.SelectNodes("double"))
				{
					values.Add(XmlReadHelper.ToDouble(v));
				}
			}
			if (values.Count > 0)
			{
				quantil = values.ToArray();
			}
		}

		/// <summary>
		/// Numbers are written with invariant formatting, so the decimal separator does not depend
		/// on the current locale.
		/// </summary>
		public void WriteXml(XmlElement elem)
		{
			WriteName(elem, Name);
			XmlReadHelper.AddElement(elem, "mw", mw.ToString(NumberFormatInfo.InvariantInfo));
			XmlReadHelper.AddElement(elem, "mabw", mabw.ToString(NumberFormatInfo.InvariantInfo));
			XmlReadHelper.AddElement(elem, "regularsamples", regularsamples.ToString(NumberFormatInfo.InvariantInfo));
			XmlReadHelper.AddElement(elem, "abortedsamples", abortedsamples.ToString(NumberFormatInfo.InvariantInfo));
			XmlReadHelper.AddElement(elem, "ReverseNiveau", ReverseNiveau.ToString(CultureInfo.InvariantCulture));
			XmlReadHelper.AddElement(elem, "memory", memory.ToString());
			if (m_Figures != null)
			{
				foreach (ResultFigure f in m_Figures.Items)
				{
					XmlReadHelper.AddElement(elem, f.key.ToString()).SetAttribute("v", f.value.ToString(NumberFormatInfo.InvariantInfo));
				}
			}
			if (Histogram != null)
			{
				// The histogram is written through the generic XmlConverter and read back by
				// histogram.ReadXml in the constructor.
				elem.AppendChild(XmlConverter.ObjectToXMLElement(elem.OwnerDocument, Histogram, "Histogram", false));
			}
			if (quantile != null)
			{
				foreach (Quantil q in quantile)
				{
					var x = XmlReadHelper.AddElement(elem, "Quantil");
					x.SetAttribute("niveau", q.niveau.ToString(NumberFormatInfo.InvariantInfo));
					x.SetAttribute("wert", q.value.ToString(NumberFormatInfo.InvariantInfo));
					x.SetAttribute("cvar", q.cvar.ToString(NumberFormatInfo.InvariantInfo));
				}
			}
			if (correlations != null)
			{
				foreach (Correlation c in correlations)
				{
					var x = XmlReadHelper.AddElement(elem, "Correlation");
					x.SetAttribute("Name", c.Name);
					// The correlation period is stored under the attribute name "year".
					x.SetAttribute("year", c.period.ToString());
					x.SetAttribute("alt", c.alt.ToString());
					x.SetAttribute("coefficient", c.coefficient.ToString(NumberFormatInfo.InvariantInfo));
				}
			}
		}

		/// <summary>
		/// This overload writes no values, only this result's name and an EqualTo child that names
		/// the other result.
		/// </summary>
		public void WriteXml(XmlElement elem, Result EqualTo)
		{
			WriteName(elem, Name);
			var eq = elem.OwnerDocument.CreateElement("EqualTo");
			WriteName(eq, EqualTo.Name);
			elem.AppendChild(eq);
		}

		/// <summary>
		/// Adds three attributes, name, period and alt, to an element owned by an existing
		/// document.
		/// </summary>
		public static void WriteName(XmlElement elem, ResultName name)
		{
			var att = elem.OwnerDocument.CreateAttribute("name");
			att.Value = name.Name;
			elem.Attributes.Append(att);
			att = elem.OwnerDocument.CreateAttribute("period");
			att.Value = name.Period.ToString();
			elem.Attributes.Append(att);
			att = elem.OwnerDocument.CreateAttribute("alt");
			att.Value = name.Alternative.ToString();
			elem.Attributes.Append(att);
		}
	}

	internal class EqualResult
	{
		public int Group
		{
			get;
			set;
		}

		public ResultName Member
		{
			get;
			set;
		}

		public Result Result
		{
			get;
			set;
		}
	}
}
