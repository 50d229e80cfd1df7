/*
 * Defines the factories for distribution kinds. Each is named by its [Distribution] attribute or
 * by its constructor argument, and makes the parameter object (an Illustration), its editor, a
 * preview chart series and the IDistribution built from those parameters. CreateAllocator turns
 * that distribution into an IAllocator. Fix, the triangle, the meta-triangle and the triangle with
 * rest follow, each casting the Illustration back to the type its own CreateIllustration makes.
 */
using System.Data;
using System.Linq;
using System.Windows.Forms.DataVisualization.Charting;
using Evdavik.Destiny;

namespace Evdavik.Distribution
{
	public abstract class  DistributionFactory
	{
		/// <summary>
		/// Set by the Distributions registry when it loads factories from the module list.
		/// </summary>
		public ICentralServiceProvider CentralServices { get; set; }

		protected readonly string m_name;

		protected DistributionFactory(string name) { m_name = name; }

		/// <summary>
		/// Unterklassen dürfen von dem Konstruktor natürlich verwenden, erben
		/// aber direkt von ihrer Basisklasse DistributionFactory und nicht von einer spezielleren
		/// Klasse, die möglicherweise einen anderen Namen produzieren wird.
		/// </summary>
		protected DistributionFactory() { m_name = DistributionID(); }

		public string Name
		{
			get { return m_name; }
		}
		
		/// <summary>
		/// Single() throws unless the type carries exactly one DistributionAttribute of its own;
		/// inherited attributes are not searched, so a subclass of a tagged factory without its own
		/// tag fails here.
		/// </summary>
		public static string DistributionID<T>() where T:DistributionFactory
		{
			return typeof(T).GetCustomAttributes(typeof(DistributionAttribute), false).Cast<DistributionAttribute>().Single().Name;
		}

		public string DistributionID()
		{
			return GetType().GetCustomAttributes(typeof(DistributionAttribute), false).Cast<DistributionAttribute>().Single().Name; 
		}

		/// <summary>
		/// For Fix this is "Distribution.Fix".
		/// </summary>
		public virtual string Label
		{
			get { return "Distribution." + Name;}
		}

		public abstract Evdavik.Distribution.Illustration CreateIllustration();

		public abstract IDistributionControl CreateControl();

		/// <summary>
		/// Create a new chart representing the given distribution.
		/// </summary>
		/// <param name="parameter"></param>
		/// <returns></returns>
		public abstract Series SchemeChart(Illustration parameter);

		public abstract IDistribution CreateDistribution(Illustration fd);

		/// <summary>
		/// A distribution that already implements IAllocator is returned as it is, any other is
		/// wrapped in a GenericAllocator, and a null distribution gives null.
		/// </summary>
		public virtual IAllocator CreateAllocator(Illustration fd)
		{
			IDistribution ret = CreateDistribution(fd);
			if (ret != null)
			{
				IAllocator alloc = ret as IAllocator;
				if (alloc != null)
				{
					return alloc;
				}
				return new GenericAllocator(ret);
			}
			return null;
		}
	}

	[Distribution("Fix")]
	public class Fix : DistributionFactory
	{
		public override Illustration CreateIllustration()
		{
			return new IllustrateFix {Name = Name};
		}
        
		public override IDistributionControl CreateControl()
		{
			return new EditorFix();
		}

		public override IDistribution CreateDistribution(Illustration fd)
		{
			return new Constant((fd as IllustrateFix).hoehe);
		}

		public override Series SchemeChart(Illustration parameter)
		{
			IllustrateFix s = parameter as IllustrateFix;

			var series = new Series {ChartType = SeriesChartType.Column};
			// One column of height 1 at the fixed value.
			series.Points.AddXY(s.hoehe,1.0);
			return series;
		}
	}

	[Distribution("dreieck")]
	public class Dreiecksverteilung : DistributionFactory
	{
		public override Illustration CreateIllustration()
		{
			return new IllustrateDreieck {Name = Name};
		}
		
		public override IDistributionControl CreateControl()
		{
			return new EditorDreieck();
		}

		public override IDistribution CreateDistribution(Illustration fd)
		{
			IllustrateDreieck dreieckverteilung = (IllustrateDreieck) fd;
			return TriangularDistribution.Create(dreieckverteilung.Min,dreieckverteilung.Mod,dreieckverteilung.Max);
		}

		public override Series SchemeChart(Illustration parameter)
		{
			IllustrateDreieck s = parameter as IllustrateDreieck;

			var series = new Series {ChartType = SeriesChartType.Area};
			// An outline only: 0 at Min and Max and a peak of 1 at Mod, not scaled to unit area.
			series.Points.AddXY(s.Min,0.0);
			series.Points.AddXY(s.Mod,1.0);
			series.Points.AddXY(s.Max,0.0);
			return series;
		}
	}

	[Distribution("MetaDreieck")]
	public class MetaDreiecksverteilung : DistributionFactory
	{
		public override Illustration CreateIllustration()
		{
			return new VerteilungMetaDreieck {Name = Name};
		}

		public override IDistributionControl CreateControl()
		{
			return new EditorMetaDreieck();
		}

		public override IDistribution CreateDistribution(Illustration fd)
		{
			VerteilungMetaDreieck s = (VerteilungMetaDreieck) fd;
			// An empty parameter set gives zero, and three fixed, equal bounds such as 5, 5, 5
			// give Constant(5). Anything else, for example fixed 3, 5, 5 or any non-fixed bound,
			// builds a MetaTriangularDistribution from each bound's own distribution.
			if (s.IsEmpty()) return Constant.Zero;
			bool isFix = s.Min.IsFix && s.Max.IsFix && s.Mod.IsFix;
			if (isFix && s.Min.FixedValue == s.Max.FixedValue && s.Min.FixedValue == s.Mod.FixedValue)
				return new Constant(s.Max.FixedValue);
			return new MetaTriangularDistribution((s.Min.CreateDistribution()),(s.Mod.CreateDistribution()),(s.Max.CreateDistribution()));
		}

		public override Series SchemeChart(Illustration parameter)
		{
			// This kind has no preview, so callers get null.
			return null;
		}
	}

	[Distribution("dreieckrest")]
    public class DreiecksverteilungRest : DistributionFactory
	{
		public override Illustration CreateIllustration()
		{
			return new IllustrateDreieckRest {Name = Name};
		}

		public override IDistributionControl CreateControl()
		{
			return new EditorDreieckRest();
		}

		public override IDistribution CreateDistribution(Illustration fd)
		{
			IllustrateDreieckRest dreieckverteilung = (IllustrateDreieckRest) fd;
			// The same triangle, with Rest as a fourth argument to TriangularDistribution.Create.
			return TriangularDistribution.Create(dreieckverteilung.Min,dreieckverteilung.Mod,dreieckverteilung.Max,dreieckverteilung.Rest);
		}

		public override Series SchemeChart(Illustration parameter)
		{
			IllustrateDreieckRest s = parameter as IllustrateDreieckRest;

			var series = new Series();
			series.ChartType = SeriesChartType.Area;
			if (s.Rest > 0)
			{
				series.Points.AddXY(s.Min, 0.0);
				series.Points.AddXY(s.Mod, 1.0);
				series.Points.AddXY(s.Max, 0.0);
			}
			else
			{
				series.Points.AddXY(s.Min,0.0);
				series.Points.AddXY(s.Mod,1.0);
				series.Points.AddXY(s.Max,0.0);
			}
			return series;
		}
	}
}
