/*
 * Drives base controls, table export, the graph editor, the style editor, charts and property
 * panels through their real drawing and event code. Results are checked by reading back pixels,
 * saved workbook cells or stored values. Shared state is set up and put back around each test: the
 * constructor installs a translator that returns keys, and tests that change the thread culture or
 * a static table style restore it in a finally block. Protected handlers are reached through small
 * subclasses that expose them.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Threading;
using Evdavik;
using Evdavik.BaseCtrl;
using Evdavik.Commands;
using Evdavik.Documents;
using Evdavik.Elements.Chart;
using Evdavik.Elements.Table;
using Evdavik.GlobalRes;
using Evdavik.Graph;
using Evdavik.StyleEditor;
using Evdavik.Undo;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>Jobs of the base controls, input panels, table export, graph editor and style editor (parts 067, 008, 016, 017, 041, 081).</summary>
	public class UiBTests
	{
		/// <summary>
		/// Document stub with no members and default values, enough for the export calls that take
		/// a document.
		/// </summary>
		class NoDoc : IReadonlyDoc
		{
			public Evdavik.Collections.IReadonlyBunchOfThings<DocMbr, IDocumentMember> Member => null;
			public T Get<T>(Key<DocMbr, T> member) => default(T);
			public T Get<T>(string name) => default(T);
			public T Get<T>(IDType<DocMbr> member) => default(T);
		}

		public UiBTests()
		{
			// Texts of the controls and the sheet name come from the translator; without a string table it returns the keys.
			Central.Instance.Set(Sole.Translator, (ILocalizeString)new LocalizedStrings { MissingKey = LocalizedStrings.MissingKeyMode.ReturnKey });
		}

		[Fact]
		public void TableExportsToXlsxWhoseCellsHoldItsValues()
		{
			var culture = Thread.CurrentThread.CurrentCulture;
			// Invariant culture lets "1250.5" parse with a point as decimal separator, so it lands
			// in the sheet as a number.
			Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;
			try
			{
				var table = new TableDef();
				var head = table.AddRow();
				head.AddCell("Position", false);
				head.AddCell("Wert", false);
				var row = table.AddRow();
				row.AddCell("Umsatz", false);
				row.AddCell("1250.5", false);
				using (var bmp = new Bitmap(10, 10))
				using (var g = Graphics.FromImage(bmp))
				{
					// The table is rendered on a small bitmap's graphics before export reads it.
					table.Render(g);
					var info = excelexport.ExportTable(g, table, new NoDoc());

					// The export returns the worksheet it wrote; saving its workbook and reopening
					// the file with ClosedXML checks what was really stored.
					var book = info.worksheet.Parent;
					book.Save();
					using (var xl = new ClosedXML.Excel.XLWorkbook(book.FullName))
					{
						var sheet = xl.Worksheet(1);
						// The translator returns keys, so the sheet name is the key itself.
						Assert.Equal("Exc.Worksheetname", sheet.Name);
						Assert.Equal("Position", sheet.Cell(1, 1).GetString());
						Assert.Equal("Umsatz", sheet.Cell(2, 1).GetString());
						Assert.Equal(1250.5, sheet.Cell(2, 2).GetDouble());
					}
					Assert.Equal(3, info.nextline);
					System.IO.File.Delete(book.FullName);
				}
			}
			finally
			{
				Thread.CurrentThread.CurrentCulture = culture;
			}
		}

		/// <summary>
		/// Console stub that remembers the last logged or prompted message and answers every
		/// question with Cancel.
		/// </summary>
		class Prompts : IConsole
		{
			public string Last;
			public void Log(string message, ConsoleCategory category) => Last = message;
			public void Prompt(string message, ConsoleCategory category) => Last = message;
			public ConsoleResult Question(string message, ConsoleResult possibleResults, ConsoleCategory category) => ConsoleResult.Cancel;
			public void Status(StatusMessage message) { }
		}

		[Fact]
		public void ExportOfAnEmptyTableOnlyTellsTheUser()
		{
			var console = new Prompts();
			Central.Instance.Set(Sole.LocaleConsole, (IConsole)console);
			using (var bmp = new Bitmap(10, 10))
			using (var g = Graphics.FromImage(bmp))
				Assert.Null(excelexport.ExportTable(g, new TableDef(), new NoDoc()));
			// An empty table yields no export, only a message, seen here as its key.
			Assert.Equal("Exc.TableEmpty", console.Last);
		}

		class TestGraph : GraphControl
		{
			/// <summary>
			/// Exposes the protected alignment handler.
			/// </summary>
			public void AlignLeft() => AlignObjectsLeft(this, EventArgs.Empty);
		}

		/// <summary>
		/// Draws the layer through the control's transform, then maps the document point with the
		/// same transform to find the pixel that shows it.
		/// </summary>
		static Color PixelOf(TestGraph control, ShapeTemplate template, PointF doc)
		{
			using (var bmp = new Bitmap(400, 300))
			using (var g = Graphics.FromImage(bmp))
			{
				g.Clear(Color.White);
				g.Transform = control.Transform;
				control.Layer.Draw(g, new RectangleF(0, 0, 400, 300), DrawInfo.LevelState.basic, template);
				var p = new[] { doc };
				control.Transform.TransformPoints(p);
				return bmp.GetPixel((int)p[0].X, (int)p[0].Y);
			}
		}

		[Fact]
		public void GraphEditorPlacesAlignsAndZoomsShapes()
		{
			var template = new ShapeTemplate();
			var species = new GraphSpecies("Box");
			template.species.Add(species, template);
			// Zoom starts at 1 so that shapes are drawn at their document size.
			var control = new TestGraph { ShapeTemplate = template, UndoStack = new CommandStack(), Layer = new GraphLayer() };
			((IZoomable)control).Zoom = 1f;

			// Inserts through an undo-stack command so placement can be undone; AddCommand also
			// performs the insert, as the node count shows.
			NodeObj Place(float x, float y)
			{
				var node = new NodeObj(species) { Location = new PointF(x, y), Size = new SizeF(40, 20) };
				node.Styles.FillColor = Color.Red;
				control.UndoStack.AddCommand("InsertNode", new ObjectInsertCommand<NodeObj>(control.Layer.NodeList, node, null));
				return node;
			}
			var a = Place(20, 10);
			var b = Place(90, 60);
			Assert.Equal(2, control.Layer.Nodes.Length);
			// Node a spans x 20–60 and y 10–30, so (40, 20) lies inside its red fill.
			Assert.Equal(Color.Red.ToArgb(), PixelOf(control, template, new PointF(40, 20)).ToArgb());

			control.Layer.Select(a, SelectMode.replace);
			control.Layer.Select(b, SelectMode.add);
			// Aligning left moves b to a's left edge at 20 and keeps its y of 60; the move goes on
			// the undo stack, so Undo returns x to 90.
			control.AlignLeft();
			Assert.Equal(20f, b.Location.X);
			Assert.Equal(60f, b.Location.Y);
			control.UndoStack.Undo();
			Assert.Equal(90f, b.Location.X);

			((IZoomable)control).Zoom = 2f;
			// At zoom 2 the x scale is 2; b, back at (90, 60) with size 40×20, covers (125, 75),
			// which lands on pixel (250, 150).
			Assert.Equal(2f, control.Transform.Elements[0]);
			Assert.Equal(Color.Red.ToArgb(), PixelOf(control, template, new PointF(125, 75)).ToArgb());
			((IZoomable)control).Zoom = 100f;
			// Zoom is clamped, so asking for 100 gives 50.
			Assert.Equal(50f, ((IZoomable)control).Zoom);
		}

		[Fact]
		public void DeletedNodeReturnsToItsPlaceOnUndo()
		{
			var species = new GraphSpecies("Box");
			var layer = new GraphLayer();
			var nodes = new[] { new NodeObj(species), new NodeObj(species), new NodeObj(species) };
			foreach (var node in nodes)
				layer.NodeList.Add(node);
			var stack = new CommandStack();
			// Deleting the middle node through the stack removes it at once.
			Assert.True(stack.AddCommand("Delete", new ObjectDeleteCommand<NodeObj>(layer.NodeList, nodes[1])));
			Assert.Equal(new[] { nodes[0], nodes[2] }, layer.NodeList);
			Assert.True(stack.Undo());
			// Undo puts the node back at index 1, not at the end, and a redo followed by a second
			// undo gives the same order.
			Assert.Equal(nodes, layer.NodeList);
			Assert.True(stack.Redo());
			Assert.True(stack.Undo());
			Assert.Equal(nodes, layer.NodeList);
		}

		[Fact]
		public void StyleEditorChangesLineColorAndTheShapeDrawsWithIt()
		{
			var styles = new VisualStyles { LineWidth = 3, LineStyle = System.Drawing.Drawing2D.DashStyle.Solid, LineColor = Color.Black, FillColor = Color.White };
			styles.ArrowStart = CustomLineCaps.Solid;
			styles.ArrowEnd = CustomLineCaps.Solid;
			// Writing the editor's choice into these values changes styles itself, as the check
			// after GetSelectedValue shows.
			var values = styles.StoredValues();
			var editor = new EditLine();
			((IStyleControl)editor).SetSelectedValue(values);
			Assert.Equal(Color.Black, editor.LineColor.Color);

			editor.LineColor.Color = Color.Blue;
			((IStyleControl)editor).GetSelectedValue(values);
			Assert.Equal(Color.Blue, styles.LineColor);

			// Rectangle at (10, 10) with size 60×40: pixel (40, 10) lies on the top edge and (40,
			// 30) lies inside.
			var node = new NodeObj() { AbsoluteRectangle = new RectangleF(10, 10, 60, 40) };
			using (var bmp = new Bitmap(100, 80))
			using (var g = Graphics.FromImage(bmp))
			{
				g.Clear(Color.White);
				new RectangleShape().Draw(styles, node, new DrawInfo(g, new RectangleF(0, 0, 100, 80), new ShapeTemplate()));
				// The edge uses the blue chosen in the editor, while the inside keeps the white
				// fill.
				Assert.Equal(Color.Blue.ToArgb(), bmp.GetPixel(40, 10).ToArgb());
				Assert.Equal(Color.White.ToArgb(), bmp.GetPixel(40, 30).ToArgb());
			}
		}

		[Fact]
		public void LineChartScalesItsAxesAndDrawsTheRowInsideThem()
		{
			var chart = new LineChart();
			var row = new LineChartRow { pen = Pens.Blue, Length = 3 };
			row[0] = new PointF(0, 0);
			row[1] = new PointF(1, 37);
			row[2] = new PointF(2, 37);
			chart.AddRow(row);
			chart.ScaleXAxis();
			// The data runs from 0 to 37, so the y axis is rounded out to 0–40 with ticks every
			// 10, labelled 0, 10, 20, 30 and 40.
			chart.ScaleYAxis();
			Assert.Equal(0f, chart.YAxis.minvalue);
			Assert.Equal(40f, chart.YAxis.maxvalue);
			Assert.Equal(10f, chart.YAxis.majortick);
			Assert.Equal(5, chart.YAxis.ticklabels.Count);

			using (var bmp = new Bitmap(400, 300))
			using (var g = Graphics.FromImage(bmp))
			{
				g.Clear(Color.White);
				chart.render(g, 400, 300, 300);
				chart.Draw(g);
				RectangleF r = chart.chartrect;
				Assert.True(r.Width > 200 && r.Height > 150);
				// ScaleValue gives offsets inside chartrect; at x 1.5 the row runs between (1, 37)
				// and (2, 37), so the pixel at y 37 lies on its flat blue segment.
				float x = r.Left + chart.XAxis.ScaleValue(1.5f), y = r.Top + chart.YAxis.ScaleValue(37);
				Assert.Equal(Color.Blue.ToArgb(), bmp.GetPixel((int)Math.Round(x), (int)Math.Round(y)).ToArgb());
			}
		}

		[Fact]
		public void ChangedTableHeaderStyleShowsInTheDrawnTable()
		{
			// The header brush is static and shared, so it is saved here and put back in finally.
			Brush old = TableStyles.TableHeaderBackground;
			try
			{
				TableStyles.TableHeaderBackground = new SolidBrush(Color.Green);
				var table = new TableDef();
				var head = table.AddRow();
				// The header row takes the header style, which uses the changed brush.
				head.CopyProperties(TableStyles.Header);
				head.AddCell("Kopf", false);
				table.AddRow().AddCell("Wert", false);
				using (var bmp = new Bitmap(200, 100))
				using (var g = Graphics.FromImage(bmp))
				{
					g.Clear(Color.White);
					table.Render(g);
					table.Draw(g, Point.Empty);
					// The middle of the header row is green; the middle of the second row is not.
					Assert.Equal(Color.Green.ToArgb(), bmp.GetPixel(1, table.rows[0].height / 2).ToArgb());
					Assert.NotEqual(Color.Green.ToArgb(), bmp.GetPixel(1, table.rows[0].height + table.rows[1].height / 2).ToArgb());
				}
			}
			finally
			{
				TableStyles.TableHeaderBackground = old;
			}
		}

		/// <summary>
		/// Subclasses expose the protected validation that leaving a box triggers.
		/// </summary>
		class Box : DoubleBox
		{
			public void Leave() => OnValidating(new CancelEventArgs());
		}
		class Percent : PercentBox
		{
			public void Leave() => OnValidating(new CancelEventArgs());
		}

		[Fact]
		public void NumberBoxesParseAndFormatInCurrentCultureAndRejectNonNumbers()
		{
			var culture = Thread.CurrentThread.CurrentCulture;
			// German culture uses "." for thousands and "," for decimals, so 1234.5 shows as
			// "1.234,5".
			Thread.CurrentThread.CurrentCulture = new CultureInfo("de-DE");
			try
			{
				var box = new Box { ErrorProvider = new System.Windows.Forms.ErrorProvider() };
				double validated = double.NaN;
				box.ValueValidated += v => validated = v;
				box.SetDoubleValue(1234.5);
				Assert.Equal("1.234,5", box.Text);

				box.Text = "2.000,25";
				box.Leave();
				Assert.Equal(2000.25, validated);
				Assert.Equal(2000.25, box.DoubleValue);
				Assert.Equal("2.000,25", box.Text);

				// Non-numeric text keeps the last good value, sets an error on the provider and
				// makes GetDoubleValue fail.
				box.Text = "zwei";
				box.Leave();
				Assert.Equal(2000.25, box.DoubleValue);
				Assert.NotEqual("", box.ErrorProvider.GetError(box));
				Assert.False(box.GetDoubleValue(out double _));

				var percent = new Percent();
				// Percent boxes show a fraction times 100, so 0.125 appears as "12,5 %" and "40 %"
				// reads back as 0.4.
				percent.SetPercentValue(0.125);
				Assert.Equal("12,5 %", percent.Text);
				percent.Text = "40 %";
				percent.Leave();
				Assert.True(percent.GetPercentValue(out double fraction));
				Assert.Equal(0.4, fraction, 10);
			}
			finally
			{
				Thread.CurrentThread.CurrentCulture = culture;
			}
		}

		[Fact]
		public void DoubleBoxRejectsValuesOutsideItsRange()
		{
			// Range 0 to 100 with the top excluded: both 100 and -1 are refused and 50 stays.
			var box = new Box { MinValue = 0, MaxValue = 100, MaxExclusive = true };
			box.SetDoubleValue(50);
			box.Text = "100";
			box.Leave();
			Assert.Equal(50, box.DoubleValue);
			box.Text = "-1";
			box.Leave();
			Assert.Equal(50, box.DoubleValue);
			box.Text = "";
			// Empty text holds no value.
			Assert.False(box.GetDoubleValue(out double _));
		}

		/// <summary>
		/// Style class with one boolean style, default false, that the radio buttons write.
		/// </summary>
		class Collation : Evdavik.Styles.StyleClass
		{
			[Evdavik.Styles.StyleAttribute, DefaultValue(false)] public bool Collate { get; set; }
		}
		class Radio : System.Windows.Forms.RadioButton
		{
			/// <summary>
			/// Exposes the protected click handler as a left click at p.
			/// </summary>
			public void Press(Point p) => OnMouseClick(new System.Windows.Forms.MouseEventArgs(System.Windows.Forms.MouseButtons.Left, 1, p.X, p.Y, 0));
		}

		[Fact]
		public void StyledRadioButtonChosenByClickIsStoredInItsStyle()
		{
			var styles = new Collation();
			var key = new Evdavik.Styles.Style { key = "Collate" };
			var rc = new RadioCollection<bool>();
			var yes = new Radio { Width = 100 };
			rc.add(new Radio { Width = 100 }, false);
			rc.add(yes, true);
			// The styler links the collection to the Collate style, so a choice is stored in
			// styles.
			new Evdavik.Styles.RadioCollectionStyler<bool>(rc).SetStyle(new Evdavik.Styles.StyleData(styles, key));
			yes.Press(new Point(5, 5));
			Assert.True(yes.Checked);
			// Clicking the button bound to true stores true under the key.
			Assert.Equal(true, styles[key]);
		}

		[Fact]
		public void EnumInputsListTheirOwnItemsAndKeepTheirOwnSelection()
		{
			// Resources are set only if none are registered yet, using the invariant culture.
			if (Central.Instance.Get<IResourceCulture>(Sole.Resources) == null)
				Central.Instance.Set(Sole.Resources, (IResourceCulture)new Evdavik.GlobalRes.Resources { Culture = CultureInfo.InvariantCulture });
			var t = new Evdavik.Properties.PropertyTemplate<Evdavik.Properties.PropertyProvider>("UiBTests");
			// Three enum members with 2, 3 and 3 items; the last two have identical item lists.
			foreach (var m in new[] { new[] { "Art", "1=Kauf,2=Miete" }, new[] { "Farbe", "1=Rot,2=Gruen,3=Blau" }, new[] { "Farbe2", "1=Rot,2=Gruen,3=Blau" } })
			{
				var pvt = new Evdavik.Properties.PropertyDataTemplate<double>(m[0]);
				pvt.SetAttribute(Evdavik.Aggr.Tools.TemplateAttributes.FormatAttribute, "enum");
				pvt.SetAttribute(Evdavik.Aggr.Tools.TemplateAttributes.EnumAttribute, m[1]);
				t.AddValue(pvt);
			}
			t.Initialize();
			var lines = new[] { "Art", "Farbe", "Farbe2" }.Select(n => new Evdavik.Boxes.InputLine { membername = n }).ToArray();
			using (var form = new System.Windows.Forms.Form())
			{
				var panel = new Evdavik.Boxes.PropertyPanel(lines, t, new Evdavik.Boxes.PropertyBindingManager(t));
				form.Controls.Add(panel);
				form.Show();
				var combos = panel.Controls.OfType<System.Windows.Forms.ComboBox>().ToArray();
				// One combo per line, each holding its own member's items.
				Assert.Equal(new[] { 2, 3, 3 }, combos.Select(c => c.Items.Count));
				combos[1].SelectedIndex = 2;
				// Changing the second combo leaves the third, with the same items, at index 0, so
				// the two do not share a selection.
				Assert.Equal(0, combos[2].SelectedIndex);
			}
		}
	}
}
