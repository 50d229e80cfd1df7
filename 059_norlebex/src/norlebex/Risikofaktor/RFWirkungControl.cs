/*
 * Lets the user edit, on a diagram, which risk factors act on which target fluctuations in a
 * Faktoreninventar. SetData fills both side lists and draws the existing Wirkungen: fluctuation
 * shapes in a left column, risk-factor shapes in a right column, joined by arrows that each carry
 * one RFElast. Dropping a list entry on the diagram asks the matching ItemStack for a shape, which
 * it creates through its ItemNeeded handler unless one with that name already exists. A connection
 * from a risk-factor shape to a fluctuation shape adds an RFElast to m_data; removing a connection
 * takes it out again. m_clearing stops the change handlers from touching m_data while ClearAll
 * empties the diagram.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using norlebex.Jitter;
using norlebex.Risikofaktor.FormWirkung;
using Evdavik.Aggr;
using Evdavik.Destiny;
using Evdavik.Formatting;
using Evdavik.Services;
using Evdavik.TimeSeries;
using teldarel.data;
using Telerik.WinControls;
using Telerik.WinControls.RadDiagramUILibrary.UI;
using Telerik.WinControls.UI;
using Telerik.WinControls.UI.Diagrams;

namespace norlebex.Risikofaktor
{
	public partial class RFWirkungControl : UserControl
	{
		/// <summary>
		/// Links a diagram shape to the lookup name it is stored under and the row index it was
		/// placed at.
		/// </summary>
		private class MyDiagramItem
		{
			public readonly string Name;
			public readonly RadDiagramShape m_shape;
			public readonly int PositionIndex;

			public MyDiagramItem(string name, RadDiagramShape shape, int position)
			{
				Name = name;
				m_shape = shape;
				PositionIndex = position;
			}
		}

		/// <summary>
		/// Adds the domain object; ToString applies the label function to DataObject, so the item
		/// reads as that label wherever it is turned into text.
		/// </summary>
		private class MyDiagramItem<T>
			: MyDiagramItem
		{
			private Func<T, string> m_labelFunction;

			public T DataObject { get; set; }

			public MyDiagramItem(string name, RadDiagramShape shape, int position, Func<T, string> labelFunction)
				: base(name, shape, position)
			{
				m_labelFunction = labelFunction;
			}

			public override string ToString()
			{
				return m_labelFunction.Invoke(DataObject);
			}
		}

		/// <summary>
		/// Carries name, target position and object to the ItemNeeded handler, which must create
		/// the shape and store it in result.
		/// </summary>
		private class ItemNeededArgs<T>
		{
			public readonly string item;
			public readonly Telerik.Windows.Diagrams.Core.Point Location;
			public RadDiagramShape result;
			public readonly T Object;

			public ItemNeededArgs(string item, Telerik.Windows.Diagrams.Core.Point Location, T _object)
			{
				this.item = item;
				this.Location = Location;
				this.Object = _object;
			}
		}

		/// <summary>
		/// Places items in one vertical column at x = m_indent, keyed by name without regard to
		/// case. topleft is the next free row; it rises on every Add and is reset only by Clear, so
		/// Remove leaves an empty row behind.
		/// </summary>
		private class ItemStack<T>
		{
			private int topleft;
			private readonly int m_indent;

			private Func<T, string> m_namefunction;
			private Func<T, string> m_labelfunction;

			public delegate void ItemNeededEventHandler(ItemNeededArgs<T> args);

			public event ItemNeededEventHandler ItemNeeded;

			private Dictionary<string, MyDiagramItem<T>> m_items = new Dictionary<string, MyDiagramItem<T>>(StringComparer.OrdinalIgnoreCase);

			public ItemStack(int indent, Func<T, string> NameFunction, Func<T, string> LabelFunction)
			{
				this.m_indent = indent;
				this.m_namefunction = NameFunction;
				this.m_labelfunction = LabelFunction;
			}

			public void Clear()
			{
				topleft = 0;
				m_items.Clear();
			}

			/// <summary>
			/// Throws if no handler set result, and Dictionary.Add throws on a name already
			/// present, so callers go through GetOrAdd. The row index is taken before either check,
			/// so a failed Add still uses up a row.
			/// </summary>
			public MyDiagramItem Add(T item)
			{
				var current = topleft++;
				var name = m_namefunction.Invoke(item);
				var args = new ItemNeededArgs<T>(name, LocationFromIndex(current), item);
				this.ItemNeeded?.Invoke(args);
				if (args.result == null)
				{
					throw new InvalidOperationException();
				}

				var mdi = new MyDiagramItem<T>(name, args.result, current,m_labelfunction) { DataObject = item };
				m_items.Add(name, mdi);
				args.result.Content = mdi;
				return mdi;
			}

			/// <summary>
			/// Returns the existing item for a name that is already placed, so dropping the same
			/// entry twice gives no second shape.
			/// </summary>
			public MyDiagramItem GetOrAdd(T item)
			{
				MyDiagramItem<T> res;
				var name = m_namefunction.Invoke(item);
				if (m_items.TryGetValue(name, out res))
				{
					return res;
				}

				return Add(item);
			}

			/// <summary>
			/// Rows are 50 units apart starting at y = 10; index 2 in the right stack gives (400,
			/// 110).
			/// </summary>
			public Telerik.Windows.Diagrams.Core.Point LocationFromIndex(int index)
			{
				return new Telerik.Windows.Diagrams.Core.Point(m_indent, 10 + 50 * index);
			}

			public MyDiagramItem<T> FindByName(string name)
			{
				MyDiagramItem<T> res;
				if (m_items.TryGetValue(name, out res))
				{
					return res;
				}

				return null;
			}

			public void Remove(string name)
			{
				m_items.Remove(name);
			}

			public void Remove(T content)
			{
				m_items.Remove(m_namefunction.Invoke(content));
			}
		}

		private class Layouter
		{
			/// <summary>
			/// Fluctuations go in the left column at x = 40, keyed by name.Name; risk factors go in
			/// the right column at x = 400, keyed by ID.
			/// </summary>
			public readonly ItemStack<SchwankungsDefinition> Left = new ItemStack<SchwankungsDefinition>(40, x => x.name.Name, x => x.CurrentLabel);
			public readonly ItemStack<ITSDef> Right = new ItemStack<ITSDef>(400, x => x.ID, x => x.label);

			public void Clear()
			{
				Left.Clear();
				Right.Clear();
			}
		}

		private readonly Layouter layouter = new Layouter();
		/// <summary>
		/// True only inside ClearAll, so DiagramElement_ItemsChanged ignores the removals caused by
		/// radDiagram1.Clear().
		/// </summary>
		private bool m_clearing = false;
		/// <summary>
		/// Maps target names from m_data.Wirkungen back to their definitions; SetData replaces both
		/// maps.
		/// </summary>
		private Dictionary<string, SchwankungsDefinition> m_schwankungen = new Dictionary<string, SchwankungsDefinition>(StringComparer.OrdinalIgnoreCase);
		private Dictionary<string, ITSDef> m_risikofaktoren = new Dictionary<string, ITSDef>(StringComparer.OrdinalIgnoreCase);
		/// <summary>
		/// Stays null until SetData; Mds_ConnectionNeeded and DiagramElement_ItemsChanged
		/// dereference it.
		/// </summary>
		private Faktoreninventar m_data = null;

		public RFWirkungControl()
		{
			InitializeComponent();

			{
				// The custom dragging service raises ConnectionNeeded; the connection is created
				// and recorded in Mds_ConnectionNeeded.
				var mds = new MyDraggingService(radDiagram1.DiagramElement);
				radDiagram1.ServiceLocator.Register<Telerik.Windows.Diagrams.Core.IDraggingService>(mds);
				mds.ConnectionNeeded += Mds_ConnectionNeeded;
			}
			radDiagram1.ServiceLocator.Register<SelectionColorService>(new SelectionColorService(radDiagram1.DiagramElement));

			// Shapes keep the fixed grid positions computed by ItemStack.LocationFromIndex.
			radDiagram1.IsPanEnabled = false;
			radDiagram1.IsZoomEnabled = false;
			radDiagram1.IsSnapToGridEnabled = false;
			radDiagram1.IsSnapToItemsEnabled = false;
			radDiagram1.IsRotationEnabled = false;
			radDiagram1.IsManipulationAdornerVisible = false;
			radDiagram1.IsResizingEnabled = false;

			// Each list has its own drop handler, so the handler knows which column a dropped
			// entry belongs to.
			var schwankungdragdrop = new RadItemDragDropManager(this.listSchwankungen, this.radDiagram1);
			schwankungdragdrop.DropItem += Schwankung_DropItem;

			var riskfactdragdrop = new RadItemDragDropManager(this.listRF, this.radDiagram1);
			riskfactdragdrop.DropItem += Risikofaktor_DropItem;

			{
				layouter.Left.ItemNeeded += Schwankung_ItemNeeded;
				layouter.Right.ItemNeeded += RF_ItemNeeded;
			}
			radDiagram1.DiagramElement.ItemsChanged += DiagramElement_ItemsChanged;
			radDiagram1.DiagramElement.ItemsChanging += DiagramElement_ItemsChanging;

			{
				// Replaces the default settings pane pages with one Tools page.
				radDiagram1.DiagramElement.SettingsPane.RadPageView.Pages.Remove(radDiagram1.DiagramElement.SettingsPane.RadPageViewPageHome);
				radDiagram1.DiagramElement.SettingsPane.RadPageView.Pages.Clear();

				var mp = new MyPageViewPage(radDiagram1.DiagramElement);
				radDiagram1.DiagramElement.SettingsPane.RadPageView.Pages.Add(mp);
				mp.Text = "Tools";
			}
		}

		/// <summary>
		/// Cancels any removal that includes a shape, so shapes stay on the diagram and only
		/// connections can be deleted.
		/// </summary>
		private void DiagramElement_ItemsChanging(object sender, DiagramItemsChangingEventArgs e)
		{
			if (e.Action == System.Collections.Specialized.NotifyCollectionChangedAction.Remove &&  e.OldItems.OfType<RadDiagramShape>().Any())
			{
				e.Cancel = true;
			}
		}

		/// <summary>
		/// A deleted connection takes its RFElast out of the first Wirkung whose Elasticities
		/// contain it; the Wirkung itself stays in m_data even when left empty.
		/// </summary>
		private void DiagramElement_ItemsChanged(object sender, DiagramItemsChangedEventArgs e)
		{
			if (m_clearing) return;
			// löschen von connections:
			if (e.Action == System.Collections.Specialized.NotifyCollectionChangedAction.Remove)
			{
				foreach (var con in e.OldItems.OfType<RadDiagramConnection>())
				{
					var rf = con.Content as RFElast;
					if (rf != null)
					{
						foreach (var r in m_data.Wirkungen)
						{
							if (r.Elasticities.Contains(rf))
							{
								r.Elasticities.Remove(rf);
								break;
							}
						}
					}
				}

				foreach (var shape in e.OldItems.OfType<RadDiagramShape>())
				{
					var rfdef = shape.Content as RFDef;
					if (rfdef != null)
					{
						layouter.Right.Remove(rfdef);
						continue;
					}
					var fluct = shape.Content as SchwankungsDefinition;
					if (fluct != null)
					{
						layouter.Left.Remove(fluct);
						continue;
					}
				}
			}
		}

		/// <summary>
		/// Acts only when the source holds a risk factor and the target a fluctuation; in any other
		/// case args.result stays null. The Wirkung for the target is reused or created, and the
		/// new RFElast is added before the arrow is drawn.
		/// </summary>
		private void Mds_ConnectionNeeded(ConnectionNeededArgs args)
		{
			var rfdef = ((args.Source.Content as MyDiagramItem<ITSDef>)?.DataObject);
			var fluct = ((args.Target.Content as MyDiagramItem<SchwankungsDefinition>)?.DataObject);
			if (rfdef != null && fluct != null)
			{
				var existing = m_data.Wirkungen.FirstOrDefault(x => x.Target == fluct.name);
				if (existing == null)
				{
					existing = new RFWirkung() { Target = fluct.name };
					m_data.Wirkungen.Add(existing);
				}
				var el = new RFElast() { Risikofaktor = rfdef.ID };
				existing.Elasticities.Add(el);

				args.result = Connection_Needed(args.Source, args.Target, el);
			}
		}

		/// <summary>
		/// Risk-factor shapes are 120 by 40 with a gold linear gradient.
		/// </summary>
		private void RF_ItemNeeded(ItemNeededArgs<ITSDef> args)
		{
			var s = new RadDiagramShape()
			{
				Text = args.Object.label,
				ElementShape = new RoundRectShape(),
				BackColor = Color.Blue,
				Position = args.Location,
				Size = new Size(120, 40)
			};
			s.DiagramShapeElement.BackColor = (Color)Colors.Gold;
			s.DiagramShapeElement.BackColor2 = Color.FromArgb(184, 140, 0);
			s.DiagramShapeElement.GradientStyle = Telerik.WinControls.GradientStyles.Linear;
			s.DiagramShapeElement.NumberOfColors = 2;
			this.radDiagram1.AddShape(s);
			args.result = s;
		}

		/// <summary>
		/// Fluctuation shapes are 120 by 40 with white text on a two-color blue gradient.
		/// </summary>
		private void Schwankung_ItemNeeded(ItemNeededArgs<SchwankungsDefinition> args)
		{
			var s = new RadDiagramShape()
			{
				Text = args.Object.CurrentLabel,
				ElementShape = new RoundRectShape(),
				BackColor = Color.Red,
				Position = args.Location,
				Size = new Size(120, 40)
			};
			s.AllowDrop = true;
			s.IsManipulationAdornerVisible = false;

			s.DiagramShapeElement.ForeColor = (Color)Colors.White;
			s.DiagramShapeElement.BackColor2 = Color.FromArgb(42, 75, 134);
			s.DiagramShapeElement.BackColor = Color.FromArgb(143, 170, 220);
			s.DiagramShapeElement.GradientStyle = Telerik.WinControls.GradientStyles.Linear;
			s.DiagramShapeElement.NumberOfColors = 2;
			this.radDiagram1.AddShape(s);
			args.result = s;
		}

		/// <summary>
		/// Content holds the RFElast so DiagramElement_ItemsChanged can find it when the connection
		/// is deleted.
		/// </summary>
		private RadDiagramConnection Connection_Needed(Telerik.Windows.Diagrams.Core.IShape source, Telerik.Windows.Diagrams.Core.IShape target, RFElast elast)
		{
			var c = new RadDiagramConnection()
			{
				ConnectionType = Telerik.Windows.Diagrams.Core.ConnectionType.Polyline,
				SourceCapType = Telerik.Windows.Diagrams.Core.CapType.None,
				TargetCapType = Telerik.Windows.Diagrams.Core.CapType.Arrow2Filled,
				Source = source,
				Target = target,
				Route = false,
				SourceConnectorPosition = "Auto",
				TargetConnectorPosition = "Auto",
				IsRotationEnabled = false,
				Content = elast
			};
			this.radDiagram1.AddConnection(c);
			return c;
		}

		/// <summary>
		/// The finally block resets m_clearing even if clearing throws, so later deletions still
		/// update m_data.
		/// </summary>
		private void ClearAll()
		{
			try
			{
				m_clearing = true;
				listRF.Items.Clear();
				listSchwankungen.Items.Clear();

				radDiagram1.Clear();
				layouter.Clear();
			}
			finally
			{
				m_clearing = false;
			}
		}

		/// <summary>
		/// ToDictionary throws if two definitions share a name or ID in any letter case. Each
		/// Wirkung must point to a known fluctuation and each elasticity to a known risk factor, or
		/// the dictionary lookup throws. A null Wirkungen is replaced by an empty BindingList so
		/// new connections have a list to go into.
		/// </summary>
		public void SetData(IEnumerable<ITSDef> rfdefs, IEnumerable<SchwankungsDefinition> fluct, IAlternativeLabel al, Faktoreninventar dataToEdit)
		{
			ClearAll();

			// Daten
			m_schwankungen = fluct.ToDictionary(x => x.name.Name, StringComparer.OrdinalIgnoreCase);
			m_risikofaktoren = rfdefs.ToDictionary(x => x.ID, StringComparer.OrdinalIgnoreCase);

			// Einfüllen
			m_data = dataToEdit;

			listRF.Items.AddRange((from x in rfdefs select new RadListDataItem(x.label, x)).ToArray());
			listSchwankungen.Items.AddRange((from x in fluct select new RadListDataItem(x.CurrentLabel, x)).ToArray());

			{
				if (dataToEdit.Wirkungen == null)
				{
					dataToEdit.Wirkungen = new BindingList<RFWirkung>();
				}
				foreach (var w in dataToEdit.Wirkungen)
				{
					var rightItem = layouter.Left.GetOrAdd(m_schwankungen[w.Target.Name]);
					foreach (var elast in w.Elasticities)
					{
						var leftItem = layouter.Right.GetOrAdd(m_risikofaktoren[elast.Risikofaktor]);
						Connection_Needed(leftItem.m_shape, rightItem.m_shape, elast);
					}
				}
			}
		}

		/// <summary>
		/// Errors are reported to the central error handler and not passed back to the drag-drop
		/// manager.
		/// </summary>
		private void Risikofaktor_DropItem(RadItemDragDropManager sender, object item)
		{
			try
			{
				var fluct = (item as RadListDataItem)?.Value as RFDef;
				if (fluct != null)
				{
					layouter.Right.GetOrAdd(fluct);
				}
			}
			catch (Exception ex)
			{
				_CentralServices.ErrorHandler(Evdavik.Central.Instance).ReportError(ex);
			}
		}

		/// <summary>
		/// Same as Risikofaktor_DropItem, but for fluctuation entries, which go into the left
		/// column.
		/// </summary>
		private void  Schwankung_DropItem(RadItemDragDropManager sender, object item)
		{
			try
			{
				var fluct = (item as RadListDataItem)?.Value as SchwankungsDefinition;
				if (fluct != null)
				{
					layouter.Left.GetOrAdd(fluct);
				}
			}
			catch (Exception ex)
			{
				_CentralServices.ErrorHandler(Evdavik.Central.Instance).ReportError(ex);
			}
		}
	}
}
