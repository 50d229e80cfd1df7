using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Xml.Serialization;
using Evdavik.Documents;
using Evdavik.Properties;
using Evdavik.TimeSeries;

namespace Evdavik.Inventory
{
	/// <summary>
	/// The values of one article at one point in time; the value fields come from the template
	/// (a generated subclass), at and EventLabel say which event produced it.
	/// </summary>
	public class SnapShot : PropertyProvider
	{
		public DateTime at;
		public string EventLabel;
	}

	/// <summary>
	/// The snapshots of one trajectory in event order. It always holds at least the start state:
	/// Clear goes back to a copy of it.
	/// </summary>
	public class SpotList
	{
		private readonly SnapShot m_start;
		private readonly List<SnapShot> m_list = new List<SnapShot>();

		public SpotList(SnapShot start)
		{
			m_start = start;
			Clear();
		}

		public int Count => m_list.Count;

		public SnapShot this[int index] => m_list[index];

		public SnapShot Current() => m_list[m_list.Count - 1];

		/// <summary>Appends a copy of the current snapshot and returns it for the event to change.</summary>
		public SnapShot Next()
		{
			var cur = Current();
			var next = (SnapShot)cur.CreateCopy();
			next.at = cur.at;
			next.EventLabel = cur.EventLabel;
			m_list.Add(next);
			return next;
		}

		/// <summary>The last snapshot taken at or before time, null if there is none.</summary>
		public SnapShot At(DateTime time) => m_list.LastOrDefault(x => x.at <= time);

		public void Clear()
		{
			m_list.Clear();
			var s = (SnapShot)m_start.CreateCopy();
			s.at = DateTime.MinValue;
			m_list.Add(s);
		}
	}

	/// <summary>Objects an event depends on; the article is refreshed when one of them changes.</summary>
	public class ListeningToList : List<INotifyPropertyChanged>
	{
	}

	public class EventArguments
	{
		private readonly Trajectory m_trajectory;
		public EventArguments(Trajectory trajectory) { m_trajectory = trajectory; }
		public SpotList Spots => m_trajectory.Spots;
		public Article Article => m_trajectory.Article;
		public Trajectory Trajectory => m_trajectory;
	}

	/// <summary>A dated change of an article; Action writes the next snapshot(s).</summary>
	public abstract class ArticleEvent
	{
		public string Label { get; set; }
		public DateTime Time { get; set; }

		public abstract void Action(EventArguments args);

		public virtual string Description => Label;

		/// <summary>Names of group sums the event reads; null if it needs none.</summary>
		public virtual IEnumerable<string> NeedsGroupSum() => null;

		public virtual void GetNotifications(ListeningToList list)
		{
		}
	}

	/// <summary>
	/// Yields the events of a trajectory in time order (same times in insertion order), each only
	/// once, and only up to the limit set last.
	/// </summary>
	public class EventEnumerator : IEnumerable<ArticleEvent>
	{
		private readonly ArticleEvent[] m_events;
		private int m_pos;
		private DateTime m_limit = DateTime.MaxValue;

		public EventEnumerator(IEnumerable<ArticleEvent> events)
		{
			m_events = events.OrderBy(e => e.Time).ToArray();
		}

		public void SetLimit(DateTime limit) { m_limit = limit; }

		public IEnumerator<ArticleEvent> GetEnumerator()
		{
			while (m_pos < m_events.Length && m_events[m_pos].Time <= m_limit)
				yield return m_events[m_pos++];
		}

		System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() => GetEnumerator();
	}

	/// <summary>One article together with its events and the snapshots they produce.</summary>
	public class Trajectory
	{
		public Trajectory(Article article)
		{
			Article = article;
			Arguments = new EventArguments(this);
		}

		public Article Article { get; protected set; }
		public EventArguments Arguments { get; }
		public List<ArticleEvent> Events { get; } = new List<ArticleEvent>();
		public SpotList Spots { get; set; }

		public EventEnumerator GetEventEnumerator() => new EventEnumerator(Events);

		/// <summary>Starts from the first snapshot again and runs all events in time order.</summary>
		public void RunAll()
		{
			Spots.Clear();
			foreach (var e in GetEventEnumerator())
				e.Action(Arguments);
		}
	}

	/// <summary>The trajectory an article shows in its editor.</summary>
	public class ArticlePreview : Trajectory
	{
		public ArticlePreview(Article article) : base(article) { }

		[XmlIgnore]
		public IDocument Document { get; private set; }

		public EventContext Context { get; set; }

		public void SetArticle(Article article, IDocument doc)
		{
			Article = article;
			Document = doc;
			Spots = article.Preview.Spots;
			ArticleSet?.Invoke(this, EventArgs.Empty);
		}

		/// <summary>Raised when SetArticle binds the article and document the editor shows.</summary>
		public event EventHandler ArticleSet;

		public void ForcedUpdateEventsAndSpots()
		{
			Article.RebuildEvents(this, Context ?? new EventContext());
			RunAll();
		}
	}

	/// <summary>
	/// What events are built from: the plan periods (startdate/enddate), the risk factors, the
	/// inventory and the group sums.
	/// </summary>
	public class EventContext
	{
		public Inventar Inventar { get; set; }
		public ITrajectoryInventar trajectory { get; set; }
		public PropertyProvider InventorySum { get; set; }
		/// <summary>Plan periods, indexed by year, each with startdate and enddate.</summary>
		public dynamic plan { get; set; }
		public IFaktoreninventar fi { get; set; }
	}

	public abstract class Article : INotifyPropertyChanged
	{
		protected Article()
		{
			Preview = new ArticlePreview(this);
		}

		public string Id { get; set; }

		/// <summary>The article's name; its tree node (003 ArticleNode) follows it.</summary>
		public string Label
		{
			get => m_label;
			set { if (value != m_label) { m_label = value; OnPropertyChanged(nameof(Label)); } }
		}
		string m_label;

		[XmlIgnore]
		public ArticlePreview Preview { get; }

		public virtual bool IsValid() => true;

		public SpotList CreateSpots(PropertyTemplate template, SnapShot start)
		{
			return new SpotList(start ?? (SnapShot)template.CreateProvider(true));
		}

		/// <summary>Fills the events of the trajectory p for the periods of ec.</summary>
		public abstract void RebuildEvents(Trajectory p, EventContext ec);

		public event PropertyChangedEventHandler PropertyChanged;

		protected void OnPropertyChanged(string name)
		{
			PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(name));
		}
	}

	/// <summary>An article that belongs to a group of the article classification.</summary>
	public abstract class GroupedArticle : Article
	{
		/// <summary>Name of the classification group (inventory) the article belongs to.</summary>
		public string Group { get; set; }
	}

	/// <summary>A named list of articles; its trajectories are the articles' previews.</summary>
	public class Inventar : ITrajectoryInventar
	{
		public string Name { get; set; }

		/// <summary>The articles; a new one comes from the page's IArticleCreator (the binding's AddingNew), as Article is abstract.</summary>
		public ArticleList List { get; } = new ArticleList { AllowNew = true };

		/// <summary>
		/// A list of articles whose bound views see Article's properties whatever kind its first article is (Mono's
		/// binding takes the first item's type, so a grid column found the name's place among Article's properties
		/// would read another property of a gold position).
		/// </summary>
		public class ArticleList : BindingList<Article>, ITypedList
		{
			public PropertyDescriptorCollection GetItemProperties(PropertyDescriptor[] listAccessors) => TypeDescriptor.GetProperties(typeof(Article));
			public string GetListName(PropertyDescriptor[] listAccessors) => nameof(Article);
		}

		[XmlIgnore]
		public IDocument Document { get; private set; }

		/// <summary>Context UpdateAll builds the events from.</summary>
		[XmlIgnore]
		public EventContext Context { get; set; }

		public void SetDocument(IDocument document) { Document = document; }

		[XmlIgnore]
		public IEnumerable<Trajectory> TrajectoryInventar => List.Select(a => (Trajectory)a.Preview);

		/// <summary>Rebuilds the events of all articles and recomputes their snapshots.</summary>
		public void UpdateAll()
		{
			var ec = Context ?? new EventContext();
			RebuildEvents(ec);
			RefreshStepwise(ec);
		}

		protected virtual void RebuildEvents(EventContext ec)
		{
			ec.Inventar = this;
			ec.trajectory = this;
			foreach (var a in List)
				a.RebuildEvents(a.Preview, ec);
		}

		protected virtual void RefreshStepwise(EventContext ec)
		{
			foreach (var tr in TrajectoryInventar)
				tr.RunAll();
		}
	}

	/// <summary>Inventories of one document, found by name.</summary>
	public abstract class InventoryStock<T> : IInventoryStock where T : Inventar
	{
		public List<T> Elements { get; set; } = new List<T>();

		protected abstract T CreateInventar(string key);

		/// <summary>The inventory with that name; a missing one is created and added.</summary>
		public Inventar GetInventar(string key)
		{
			var inv = Elements.FirstOrDefault(x => x.Name == key);
			if (inv == null)
				Elements.Add(inv = CreateInventar(key));
			return inv;
		}

		public bool Contains(string key) => Elements.Any(x => x.Name == key);

		public void AddInventar(Inventar inv) { Elements.Add((T)inv); }
	}

	public class ArticleColumnMap
	{
		[XmlAttribute] public string column;
		[XmlAttribute] public string target;
	}

	/// <summary>A group of the article classification with its column-to-position maps and subgroups.</summary>
	public class ArticleGroup
	{
		[XmlAttribute] public string Name;
		// XmlSerializer sets an array without elements in the file to null: kept empty instead
		[XmlElement("Map")] public ArticleColumnMap[] __maps { get => m_maps; set => m_maps = value ?? new ArticleColumnMap[0]; }
		[XmlElement("Group")] public ArticleGroup[] Groups { get => m_groups; set => m_groups = value ?? new ArticleGroup[0]; }
		ArticleColumnMap[] m_maps = new ArticleColumnMap[0];
		ArticleGroup[] m_groups = new ArticleGroup[0];

		/// <summary>This group or the first subgroup (depth first) with that name; null if none.</summary>
		public ArticleGroup FindGroup(string name)
		{
			if (Name == name) return this;
			return Groups.Select(g => g.FindGroup(name)).FirstOrDefault(g => g != null);
		}

		[XmlAttribute] public string label;
		[XmlIgnore] public string name => Name;
		/// <summary>The subgroups; null for a leaf group.</summary>
		[XmlIgnore] public ArticleGroup[] childs => Groups != null && Groups.Length > 0 ? Groups : null;
		/// <summary>Leaf groups (inventories) of this tree, depth first.</summary>
		[XmlIgnore] public ArticleGroup[] Leaves => childs == null ? new[] { this } : childs.SelectMany(g => g.Leaves).ToArray();
		/// <summary>Number of leaf groups of this tree.</summary>
		[XmlIgnore] public int Length => Leaves.Length;

		/// <summary>This tree reduced to the leaf groups that map a column to target (flat: they become the childs); null if none.</summary>
		public ArticleGroup GetTreeThatMapsTo(string target)
		{
			var leaves = Leaves.Where(g => g.__maps.Any(m => m.target == target)).ToArray();
			return leaves.Length == 0 ? null : new ArticleGroup { Name = Name, label = label, Groups = leaves };
		}

		[XmlIgnore]
		public IEnumerable<string> AllTargets => __maps.Select(m => m.target).Concat(Groups.SelectMany(g => g.AllTargets)).Distinct();
	}

	/// <summary>The article catalogue (config file "ArticleDefinition").</summary>
	public class ArticleDefinition
	{
		public ArticleGroup Classification;
	}

	/// <summary>Creates articles and their editors for one inventory group.</summary>
	public interface IArticleCreator
	{
		Article CreateArticle();
		IArticleControl CreateForm();
		bool MitUmschichtung { get; }
	}
}
