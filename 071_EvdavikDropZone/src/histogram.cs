/*
 * Represents a distribution as an array of clusters, each with a relative frequency, an absolute
 * count, a float interval and an optional center, and writes it to XML and reads it back. Clusters
 * come from a sorted or general creation service, or from a constant value, or from a constant
 * value with a probability and a fallback value. Writing picks Method0 or Method5 from the cluster
 * count and any NaN limits. Reading runs through ReadXml(XmlNode, int) and switches on the "m"
 * attribute, because the standard IXmlSerializable read throws.
 */
using System;
using System.Linq;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;
using Evdavik;
using Evdavik.DropZone.Results;
using Evdavik.Numerics;

namespace Evdavik.DropZone
{
	[Serializable]
	public class histogramcluster : IEquatable<histogramcluster>
	{
		/// <summary>
		/// Frequence has no XML attribute, so only the count, the limits and the center are written
		/// as attributes.
		/// </summary>
		[XmlIgnore]
		public double frequence;

		[XmlAttribute("a")]
		public int absolute;

		[XmlAttribute("f")]
		public float lowerlimit;

		[XmlAttribute("t")]
		public float upperlimit;

		/// <summary>
		/// NaN means the cluster has no center. IsValidCenter tests this, and IsEquidistant on the
		/// histogram requires a center on every cluster.
		/// </summary>
		[XmlAttribute("c")]
		public float center = float.NaN;

		public histogramcluster()
		{
		}
		/// <summary>
		/// Absolute stays 0 and center stays NaN with this constructor.
		/// </summary>
		public histogramcluster(double frequence, float lowerlimit, float upperlimit)
		{
			this.frequence = frequence;
			this.lowerlimit = lowerlimit;
			this.upperlimit = upperlimit;
		}
		public histogramcluster Clone()
		{
			// A shallow copy is enough here, since every field is a value type.
			return (histogramcluster)this.MemberwiseClone();
		}

		#region Auswertung
		[XmlIgnore]
		public bool IsValidCenter => !double.IsNaN(center);

		[XmlIgnore]
		public bool IsDiscrete =>this.lowerlimit == this.upperlimit;

		[XmlIgnore]
		public bool IsValidInterval => !this.lowerlimit.IsNaNOrInfinity() && !this.upperlimit.IsNaNOrInfinity() && !this.frequence.IsNaNOrInfinity();

		public override string ToString()
		{
			// With invariant culture, limits 1 and 2, frequence 0.25, absolute 5 and a NaN center
			// give "[1-2]:25%(5)NaN".
			return string.Format("[{0}-{1}]:{2:0.##%}({3}){4}",this.lowerlimit,this.upperlimit,this.frequence,this.absolute,center);
		}
		#endregion

		#region IEquatable
		/// <summary>
		/// Frequence is left out of the comparison, while absolute must match exactly.
		/// </summary>
		public bool Equals(histogramcluster q)
		{
			if(q==null) return false;
			if(q==this) return true;
			return
				this.absolute==q.absolute&&
				this.lowerlimit.Eq(q.lowerlimit) &&
				this.upperlimit.Eq(q.upperlimit) &&
				center.Eq(q.center)
				;
		}
		public override bool Equals(object obj)
		{
			return this.Equals(obj as histogramcluster);
		}

		public override int GetHashCode()
		{
			// Only absolute and the center's hash are OR-ed together. The limits and frequence
			// don't contribute.
			return absolute | center.GetHashCode();
		}
		#endregion
	}
	[Serializable]
	public class histogram : IEquatable<histogram>, IXmlSerializable
	{
		[XmlElement("cl")]
		public histogramcluster[] cluster;
		const bool skipnan=true;
		public bool skipzeros;
		[XmlElement("DefaultClusterWidth")]
		public double _DefaultClusterWidth { get { return Scale.ClusterWidth; } set { Scale.ClusterWidth=value; } }

		[XmlIgnore]
		public bool IsEquidistant { get { return cluster.All(x=>x.IsValidCenter); } }

		[XmlIgnore]
		public HistogramScale Scale { get; set; } = new HistogramScale();

		public histogram()
		{
		}

		public bool  Equals(histogram other)
		{
			if(cluster==null) return other==null;
			if(other==null) return false;
			// SequenceEqual uses histogramcluster.Equals pairwise, so the cluster order matters.
			if(!cluster.SequenceEqual(other.cluster)) return false;
			return Scale.Equals(other.Scale)&&skipzeros==other.skipzeros;
		}

		public override bool Equals(object obj)
		{
			return this.Equals(obj as histogram);
		}

		public override int GetHashCode()
		{
			return base.GetHashCode();
		}

		public histogram Clone()
		{
			// MemberwiseClone shares the cluster array and Scale. The array is replaced with
			// per-element clones so cluster edits stay separate, but Scale remains shared.
			histogram n=(histogram)this.MemberwiseClone();
			n.cluster=new histogramcluster[cluster.Length];
			for(int i=0;i<n.cluster.Length;i++)
				n.cluster[i]=this.cluster[i].Clone();
			return n;
		}

		public histogram(BufVector vector, bool skipzeros, bool keepEquidistant = false)
		{
			this.skipzeros=skipzeros;
			// The BufVector path uses the sorted service with keepEquidistant false by default.
			// The double[] path below uses the general service with true by default.
			var ff = new SortedHistogramCreationService().SortedVector(vector, skipzeros, keepEquidistant);
			this.cluster=ff.cluster;
			this.Scale=ff.scale;
		}
		public histogram(double[] data, bool skipzeros, bool keepEquidistant = true)
		{
			this.skipzeros=skipzeros;
			var ff = new GeneralHistogramCreationService().UnsortedVector(data, skipzeros, keepEquidistant);
			this.cluster=ff.cluster;
			this.Scale=ff.scale;
		}
		public override string ToString()
		{
			return $"Verteilung {""}={cluster?.Length ?? 0} Cluster";
		}

		public histogram(double constantvalue)
		{
			// Gives one discrete cluster with frequency 1. Scale keeps its default instance.
			this.cluster=new [] { new histogramcluster(1,(float)constantvalue,(float)constantvalue) };
		}

		/// <summary>
		/// Pd is the probability of constantvalue and 1-pd that of abortedvalue, with the clusters
		/// ordered by ascending value. For example, pd 0.3, constant 5 and aborted 2 give
		/// [2:0.7],[5:0.3]. Equal values give two clusters, constant first.
		/// </summary>
		public histogram(double constantvalue,double pd,double abortedvalue)
		{
			if(pd==0d)
			{
				this.cluster=new [] { new histogramcluster(1,(float)abortedvalue,(float)abortedvalue) };
				return;
			}
			if(pd==1d)
			{
				this.cluster=new [] { new histogramcluster(1,(float)constantvalue,(float)constantvalue) };
				return;
			}
			if(abortedvalue<constantvalue)
			{
				this.cluster=new [] { new histogramcluster((float)(1-pd),(float)abortedvalue,(float)abortedvalue),new histogramcluster((float)pd,(float)constantvalue,(float)constantvalue) };
				return;
			}
			this.cluster=new [] { new histogramcluster((float)pd,(float)constantvalue,(float)constantvalue),new histogramcluster((float)(1-pd),(float)abortedvalue,(float)abortedvalue) };
		}

		public int TotalAbsolute { get { return this.cluster.Sum(x => x.absolute); } }
		public double TotalFrequency { get { return this.cluster.Sum(x => x.frequence); } }

		 void IXmlSerializable.WriteXml(XmlWriter writer)
		{
			_WriteXml(writer, false);

		}

		public  void _WriteXml(XmlWriter writer, bool plain)
		{
			// An empty histogram writes only m="-1", with no width or skipzeros elements. ReadXml
			// maps -1 back to an empty array.
			if(cluster.Length==0)
			{
				writer.WriteAttributeString("m","-1");
				return;
			}
			// Method0 is used for fewer than 4 clusters, for plain output, or when any limit or
			// center is NaN; otherwise Method5. For example, 3 clusters always take Method0.
			var method= cluster.Length<4 || plain || cluster.Any(x => float.IsNaN(x.lowerlimit) || float.IsNaN(x.center) || float.IsNaN(x.upperlimit)) ? (Results.Serialization.IWriteMethod)new Results.Serialization.Method0() : (Results.Serialization.IWriteMethod)new Results.Serialization.Method5();
			method.WriteXml(writer, cluster);
			writer.WriteElementString("DefaultClusterWidth",Scale?.ClusterWidth.ToInvariant());
			writer.WriteElementString("skipzeros", skipzeros ? "true" : "false");
		}

		void IXmlSerializable.ReadXml(XmlReader reader)
		{
			throw new NotSupportedException();
		}

		public void ReadXml(XmlNode xh, int total)
		{
			// Settings are read before the clusters and written straight into Scale, so Scale must
			// be set.
			skipzeros=XmlReadHelper.ToBool(xh.SelectSingleNode("skipzeros"));
			Scale.ClusterWidth=XmlReadHelper.ToDouble(xh.SelectSingleNode("DefaultClusterWidth"));
			// Negative codes and 1 to 5 choose a reader directly. For 0 the node is probed in the
			// fixed order 0, 1, 2, 4, 5, 3, and the first match wins. Any unmatched code leaves
			// cluster as it was.
			int mtd=XmlReadHelper.ToInt(xh.Attributes["m"]);
			switch(mtd)
			{
			case -1: cluster=Array.Empty<histogramcluster>();
				break;
			case -2:
				cluster=new Results.Serialization.Method0().ReadXml(xh, total).ToArray();
				break;
			case 1:

				// Method1 reads without the total count, unlike the other readers.
				cluster=new Results.Serialization.Method1().ReadXml(xh).ToArray();
				break;
			case 2 :

				cluster=new Results.Serialization.Method2().ReadXml(xh, total).ToArray();
				break;
			case 3:

				cluster=new Results.Serialization.Method3().ReadXml(xh, total).ToArray();
				break;
			case 4:

				cluster=new Results.Serialization.Method4().ReadXml(xh, total).ToArray();
				break;
			case 5: cluster=new Results.Serialization.Method5().ReadXml(xh, total).ToArray();
				break;
			case 0:
				if(Results.Serialization.Method0.IsMethod0(xh))
				{
					cluster=new Results.Serialization.Method0().ReadXml(xh, total).ToArray();
				}
				else if(Results.Serialization.Method1.IsMethod1(xh))
					cluster=new Results.Serialization.Method1().ReadXml(xh).ToArray();
				else if(Results.Serialization.Method2.IsMethod2(xh))
				{
					cluster=new Results.Serialization.Method2().ReadXml(xh, total).ToArray();
				}
				else if(Results.Serialization.Method4.IsMethod4(xh))
				{
					cluster=new Results.Serialization.Method4().ReadXml(xh, total).ToArray();
				}
				else if(Results.Serialization.Method5.IsMethod5(xh))
				{
					cluster=new Results.Serialization.Method5().ReadXml(xh, total).ToArray();
				}
				else if(Results.Serialization.Method3.IsMethod3(xh))
					cluster=new Results.Serialization.Method3().ReadXml(xh, total).ToArray();
				break;
			}

		}

		

		public XmlSchema GetSchema()
		{
			// No schema is supplied for this type.
			return null;
		}
	}
}
