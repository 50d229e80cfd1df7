/*
 * Builds a tree of boxes for one chosen position and shows it on a MoveableGrid: either a
 * dependency tree from the property templates' dependency lists or a formula tree rebuilt from a
 * formula template's compiled operator sequence. A MoveableTreeData object holds the user's
 * choices. The UI handlers write into it, and its PropertyChanged event drives UpdateAll, which
 * rebuilds or fetches the tree, or UpdateJAWerte, which refreshes only the node values. Built
 * trees are cached by TreeName in TreeRoots. Node labels and values come from CurrentDocument and
 * the selected year, so the document and templates should be set before trees are built.
 */
using MoveableGrid;
using teldarel;
using teldarel.data;
using Evdavik;
using Evdavik.Algebra;
using Evdavik.Algebra.Variables;
using Evdavik.Aggr;
using Evdavik.Formatting;
using Evdavik.Properties;
using Evdavik.Services;
using Evdavik.Documents;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Xml.Serialization;
using System.Windows.Forms;

namespace norlebex.Risiken.MoveableTree
{
	public partial class MoveableTree : Evdavik.BaseCtrl.BaseControl
	{
		#region Member

		/// <summary>
		/// Tree currently on the grid; UpdateAll, CmdLoad_Click and the constructor replace it, and
		/// Reposition, CmdSave_Click and UpdateJAWerte work on it.
		/// </summary>
		private NodeBox m_root;
		/// <summary>
		/// Cache of built roots keyed by MoveableTreeData.TreeName; UpdateAll reads it whenever
		/// TreeName is non-null, so it must be assigned through TreeRoots before then.
		/// </summary>
		private Dictionary<String, NodeBox> m_treeroots;
		/// <summary>
		/// Starts as an empty template; LoadTemplate replaces it and LoadJAConfigFile adds
		/// properties to it.
		/// </summary>
		private Evdavik.Properties.PropertyTemplate m_propertyTemplate;
		private Evdavik.Documents.IDocument m_doc;
		private MoveableTreeData m_data;


		/// <summary>
		/// Names of formula templates already expanded during the current build (case-insensitive);
		/// it stops cyclic formulas from recursing forever and is cleared at the start of each
		/// UpdateAll.
		/// </summary>
		private HashSet<String> CreatedFormula;


		#endregion

		#region Properties
		public Dictionary<String, NodeBox> TreeRoots
		{
			get { return m_treeroots; }
			set { m_treeroots = value; }
		}


		public MoveableGrid.MoveableGrid.RectangleList Get_IRectList
		{
			get
			{
				return moveableGrid1.Rectangles;
			}
		}

		public MoveableGrid.MoveableGrid Get_Grid
		{
			get { return moveableGrid1; }
		}


		/// <summary>
		/// The setter moves the PropertyChanged subscription to the new object, mirrors its
		/// settings into the controls and rebuilds once.
		/// </summary>
		public MoveableTreeData Data
		{
			get
			{
				return m_data;
			}
			set
			{
				if (value != m_data)
				{
					if (m_data != null) m_data.PropertyChanged -= m_data_PropertyChanged;
					m_data = value;
					if (m_data != null) m_data.PropertyChanged += m_data_PropertyChanged;

					// Setting Checked raises the CheckedChanged handlers further down, which write
					// the same values back into m_data.
					ChkRebuildTree.Checked = m_data.RebuildTreeActivated;
					RadDependencyTree.Checked = m_data.DependencyTreeSelected;
					RadFormulaTree.Checked = !m_data.DependencyTreeSelected;

					// Matching is by JaDataItem.Name, so the positions must already be loaded for
					// a selection to appear; setting SelectedItem in code does not raise
					// SelectionChangeCommitted.
					foreach (JaDataItem jd in CmbJAPositions.Items)
					{
						if (jd.Name == m_data.SelectedJAPosition)
						{
							CmbJAPositions.SelectedItem = jd;
							break;
						}
					}

					if (!string.IsNullOrEmpty(m_data.SelectedJAYear))
					{
						foreach (teldarel.data.Jahresabschluss ja in CmbJAJahr.Items)
						{
							// The year is compared as text against Stichtag.Year; the loop has no
							// break, so if several entries share a year the last one is selected.
							if (String.Equals(ja.Stichtag.Year.ToString(), m_data.SelectedJAYear, StringComparison.Ordinal))
							{
								CmbJAJahr.SelectedIndex = CmbJAJahr.Items.IndexOf(ja);
							}
						}
					}

					UpdateAll();
				}
			}
		}
		#endregion



		void m_data_PropertyChanged(object sender, PropertyChangedEventArgs e)
		{
			// A year change only reformats the values on the existing nodes; any other property
			// change rebuilds or refetches the tree.
			if (e.PropertyName == "SelectedJAYear")
				UpdateJAWerte();
			else
				UpdateAll();
		}

		/// <summary>
		/// On a cache miss it builds a new tree for SelectedJAPosition, collapses it, lays it out
		/// and stores it under TreeName; on a hit it reuses the cached root, keeping that tree's
		/// existing layout and state. With no TreeName it shows a bare "root" placeholder. In both
		/// cases it then refreshes values and puts the nodes on the grid.
		/// </summary>
		public void UpdateAll()
		{
			m_root = null;
			CreatedFormula.Clear();
			if (m_data.TreeName != null)
			{
				if (!m_treeroots.ContainsKey(m_data.TreeName))
				{
					m_root = new NodeBox(0, 2, 180, 40);
					m_root.Name = m_data.SelectedJAPosition;
					m_root.Text = m_data.SelectedJAPosition;
					if (m_data.DependencyTreeSelected)
					{
						// Positions already expanded in this build, shared across the whole
						// recursion.
						List<string> handled = new List<string>();
						BuildDependencyTree(m_root, handled);
						m_root.CollapseTo(3);
					}
					else
					{
						BuildFormulaTree(m_root);
						// OptimizeFormulaTree changes the tree in place and returns the same node.
						m_root = OptimizeFormulaTree(m_root);

						m_root.CollapseTo(5);
					}
					this.Reposition();

					m_treeroots.Add(m_data.TreeName, m_root);
				}
				// A tree built just above is read back here from the cache it was stored in.
				m_root = m_treeroots[m_data.TreeName];
			}
			else
			{
				m_root = new NodeBox(0, 2, 180, 40);
				m_root.Text = "root";
				m_root.Name = "root";
			}
			UpdateJAWerte();
			AddRoot();
		}



		// Add the root node of the tree to the MoveableGrid
		// and add label changed handlers to all of the nodes.
		public MoveableTree()
		{
			this.InitializeComponent();
			// Created before the first build, because UpdateAll clears it unconditionally.
			this.CreatedFormula = new HashSet<string>(StringComparer.InvariantCultureIgnoreCase);
			// Initialisierung mit leerem Template
			m_propertyTemplate = new PropertyTemplate(null);
			m_root = new NodeBox(0, 2, 180, 40);
			m_root.Text = "root";
			m_root.Name = "root";



			// Overrides the 100x100 grid size set in InitializeComponent.
			moveableGrid1.GridSize = new Size(200, 50);

			ZoomBox.Items.AddRange(new object[] { 1f, 0.9f, 0.75f, 0.6f, 0.5f });
			// Selecting index 0 raises ZoomBox_SelectedIndexChanged, which sets Zoom to 1.
			ZoomBox.SelectedIndex = 0;

			AddRoot();
		}
		/// <summary>
		/// Depth-first, parent before children; each visited node gets a PropertyChanged handler so
		/// that edits can trigger relayout.
		/// </summary>
		private void AddTree(NodeBox ParentNode)
		{
			ParentNode.PropertyChanged += new PropertyChangedEventHandler(ParentNode_PropertyChanged);
			moveableGrid1.Add(ParentNode);
			foreach (NodeBox Child in ParentNode.Childs)
			{
				AddTree(Child);
			}
		}

		// Recursively add all nodes in a tree to 
		// the MoveableGrid.
		private void AddRoot() 
		{
		    // Cleared first so that boxes from the previous tree do not stay on the grid.
		    moveableGrid1.Clear();
			AddTree(m_root);
		}

		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public IDocument CurrentDocument
		{
			get
			{
				return m_doc;
			}
			set
			{
				m_doc = value;

				CmbJAJahr.Items.Clear();
				// Actual statements are listed before planned ones; SetNodeValue later casts the
				// selected item to PropertyProvider.
				CmbJAJahr.Items.AddRange(m_doc.Get<Jahresabschluesse>(JA.ISTJAHRESABSCHLUESSE).ItemArray);
				CmbJAJahr.Items.AddRange(m_doc.Get<Jahresabschluesse>(JA.PLANJAHRESABSCHLUESSE).ItemArray);
			}
		}

		void ParentNode_PropertyChanged(object sender, PropertyChangedEventArgs e)
		{
			// Relayout only happens when the automatic-update box is ticked; the scroll area is
			// refreshed either way.
			if (ChkRebuildTree.Checked)
				Reposition();
			moveableGrid1.UpdateScrollSize();
		}

		/// <summary>
		/// Places the root at the origin and lets Shrink pack the tree. If the packed bounds reach
		/// above the root, the whole tree is shifted down by the overhang: with the root at Y 0 and
		/// bounds.Top at -120, the tree moves by (0, 120), so nothing sits at negative coordinates.
		/// </summary>
		private void Reposition()
		{
			m_root.TreeLocation = new Point(0, 0);

			m_root.Shrink();

			Rectangle bounds = m_root.TreeBounds;

			if (bounds.Top != m_root.TreeLocation.Y)
			{
				m_root.MoveTree(new Size(0, m_root.TreeLocation.Y - bounds.Top));
			}
		}

		/// <summary>
		/// A dependency without a Group that has not been handled yet becomes a full child showing
		/// its value and is expanded recursively. Every other dependency becomes a leaf marked
		/// "[t-1]": red when it has no Group but was already handled, light green when it has a
		/// Group.
		/// </summary>
		private void BuildDependencyTree(NodeBox ParentNode, List<string> handled)
		{
			if(handled.Contains(ParentNode.Name))
				return;

			handled.Add(ParentNode.Name);

			PropertyValueTemplate pvt = m_propertyTemplate?.SourceTemplate.GetTemplate(ParentNode.Name);
			if (pvt == null) return;
			Evdavik.Algebra.Dependency[] deps = pvt.DependsFrom();
			// The label provider is fetched once per call and reused for every child.
			var position = Evdavik.Aggr.DefaultResultLabel.PositionResultLabel(m_doc);
			if (deps != null)
			{
				foreach (Evdavik.Algebra.Dependency dep in deps)
				{
					if (dep.Group == null && !handled.Contains(dep.Item))
					{
						NodeBox node = new NodeBox(new Point(0, 0), ParentNode.Size) { Name = dep.Item };

						node.Text = position.PositionLabel(dep.Item, FormatGrading.Middle);
						
						SetNodeValue(node);
						ParentNode.Childs.Add(node);
						BuildDependencyTree(node, handled);
					}
					else
					{
						NodeBox node = new NodeBox(new Point(0, 0), ParentNode.Size) { Name = dep.Item, BackgroundColor = dep.Group == null ? Color.Red : Color.LightGreen };
						node.Text = position.PositionLabel(dep.Item, FormatGrading.Middle) + "[t-1]";
						ParentNode.Childs.Add(node);
					}
				}
			}
		}



		/// <summary>
		/// Post-order pass that merges a child into its parent when both show the same
		/// single-character arithmetic operator. For example +(+(a,b),c) becomes +(c,a,b): the
		/// grandchildren are appended at the end and the merged child is removed. The index is
		/// stepped back so that the element that slides into its slot is still checked.
		/// Two-character operators such as "&lt;=" are never merged.
		/// </summary>
		private NodeBox OptimizeFormulaTree(NodeBox ParentNode)
		{
			for (int i = 0; i < ParentNode.Childs.Count; i++)
			{
				OptimizeFormulaTree(ParentNode.Childs[i]);
			}

			//To superflous knoten loeschen
			if (ParentNode.Text.Length == 1 && ParentNode.Text.IndexOfAny("+-*/".ToCharArray())>=0)
			{
				for (int i = 0; i < ParentNode.Childs.Count; i++)
				{
					if (ParentNode.Text == ParentNode.Childs[i].Text)
					{
						ParentNode.Childs.AddRange(ParentNode.Childs[i].Childs);
						ParentNode.Childs.RemoveAt(i--);
					}
				}
			}
			return ParentNode;
		}

		/// <summary>
		/// Expands only formula templates. A name seen before in this build is not expanded again;
		/// it is tinted light blue instead.
		/// </summary>
		private void BuildFormulaTree(NodeBox ParentNode)
		{
			try
			{
				PropertyValueTemplate pvt = m_propertyTemplate?.SourceTemplate.GetTemplate(ParentNode.Name);
				if (pvt is PropertyFormulaTemplate)
				{
					if (!CreatedFormula.Contains(ParentNode.Name))
					{
						// Umklappen und evaluate dummy loeschen
						List<ExOperator> op = new List<ExOperator>((pvt as PropertyFormulaTemplate).Executable.Operators);

						// For the sequence [o1..on], reversing and removing the first element
						// drops on. The Stack constructor then pushes on-1 first and o1 last, so
						// the pops below return o1, o2, ... in the original postfix order.
						op.Reverse();
						op.RemoveAt(0);

						Stack<ExOperator> subFomula = new Stack<ExOperator>(op);

						Stack<NodeBox> nodestack = new Stack<NodeBox>();

						CreatedFormula.Add(ParentNode.Name);
						CreateFormulaNode(subFomula, nodestack);
						// Once the whole sequence is consumed, the top of nodestack is the root of
						// the expression.
						NodeBox childnode = nodestack.Pop();
						ParentNode.Childs.Add(childnode);
					}
					else
					{
						ParentNode.BackgroundColor = Color.LightBlue;
					}

				}
			}
			catch (Exception error)
			{
				// Errors are reported and not rethrown, so whatever part of the tree was built so
				// far remains.
				Evdavik.Services._CentralServices.ErrorHandler(Central.Instance).ReportError(error);
			}

		}
		/// <summary>
		/// Maps operator function names to short display symbols. It returns null for any other
		/// name, and CreateFormulaNode then shows the operator's own text in a full-size box.
		/// </summary>
		private string FunctionToOperator(string key)
		{
			switch (key)
			{
				case "DoubleAdd":          //! Adds two double values
				case "IntAdd":             //! Adds two integer values
					return "+";
				case "DoubleSub":          //! Substracts two double values
				case "IntSub":             //! Substracts two integer values
					return "-";
				case "DoubleMul":          //! Multiplies two double values
				case "IntMul":             //! Multiplies two integer values
					return "*";
				case "DoubleDiv":          //! Divides two    double values
				case "IntDiv":             //! Divides two integer values
					return "/";



				case "DoubleLess":         //! Boolean true, if left parameter is less than right parameter
				case "IntLess":            //! Boolean true, if left parameter is less than right parameter
					return "<";
				case "DoubleLessOrEqual":  //! Boolean true, if left parameter is less or equal than right parameter
				case "IntLessOrEqual":     //! Boolean true, if left parameter is less or equal than right parameter
					return "<=";

				case "IntGreater":         //! Boolean true, if left parameter is greater than right parameter
				case "DoubleGreater":      //! Boolean true, if left parameter is greater than right parameter
					return ">";
				case "IntGreaterOrEqual":  //! Boolean true, if left parameter is greater or equal than right parameter
				case "DoubleGreaterOrEqual":  //! Boolean true, if left parameter is greater or equal than right parameter
					return ">=";

				case "BoolEqual":          //! Boolean true, if left parameter equals right parameter
				case "DoubleEqual":        //! Boolean true, if left parameter equals right parameter
				case "IntEqual":           //! Boolean true, if left parameter equals right parameter
					return "==";

				case "IntUnequal":         //! Boolean true, if left parameter does not equal right parameter
				case "DoubleUnequal":      //! Boolean true, if left parameter does not equal right parameter
				case "BoolUnequal":        //! Boolean true, if left parameter does not equal right parameter
					return "!=";

				case "BoolAnd":           //! Boolean and
					return "&&";
				case "BoolOr":            //! Boolean or
					return "||";
				case "BoolXor":           //! Boolean xor
					return "^";
				case "BoolNot":           //! Boolean not
					return "!";
				case "BoolTrue":          //! constant ->true
					return "WAHR";
				case "BoolFalse":         //! constant ->false
					return "FALSCH";
			}
			return null;


		}
		/// <summary>
		/// Evaluates the postfix operators symbolically, using nodestack in place of values. A
		/// function pops ParamCount operands and pushes one node; any other operator pushes a leaf
		/// node.
		/// </summary>
		private void CreateFormulaNode(Stack<ExOperator> subFomula, Stack<NodeBox> nodestack)
		{
			while (subFomula.Count > 0)
			{
				ExOperator op = subFomula.Pop();
				

				if (op is FuncExOperator)
				{
					NodeBox parentnode = new NodeBox();

					var functn = FunctionToOperator((op as FuncExOperator).FunctionName);
					if(functn != null)
					{
						parentnode.Name = (op as FuncExOperator).FunctionName;
						parentnode.Text = functn;
						parentnode.Size = new Size(50, 50);
					}
					else
					{
						parentnode.Name = op.ToString();
						parentnode.Text = op.ToString();
						parentnode.Size = m_root.Size;
					}

					for (int i = 0; i < (op as FuncExOperator).ParamCount; i++)
					{
						// Inserting at 0 restores left-to-right order: for "a b DoubleSub", b is
						// popped first, then a lands before it, giving -(a,b).
						parentnode.Childs.Insert(0, nodestack.Pop());
					}
					if (String.Equals((op as FuncExOperator).FunctionName, "DoubleIf", StringComparison.Ordinal))
					{
						// The first operand is the condition and is folded into the box text as
						// "WENN" plus its infix form; the remaining children are the branches.
						parentnode.Text = "WENN " + NodeText(parentnode.Childs[0]);
						parentnode.Childs.RemoveAt(0);
						parentnode.Size = m_root.Size;
					}

					nodestack.Push(parentnode);

				}
				else
				{
					// An operator that consumes stack operands is treated as reading a value from
					// the previous period: its operands are discarded and it is shown as a light
					// green "[t-1]" leaf that is not expanded.
					int stackops = op.StackUse().pop;
					bool expandonlyretrievepos = false;
					while (stackops > 0)
					{
						nodestack.Pop();
						stackops--;
						expandonlyretrievepos = true;
					}

					NodeBox parentnode = new NodeBox()
					{ 
						Name = op.ToString(), 
						Text = DefaultResultLabel.PositionResultLabel(m_doc).PositionLabel(op.ToString(), FormatGrading.Middle) + (expandonlyretrievepos ? "[t-1]" : String.Empty),
						BackgroundColor = expandonlyretrievepos ? Color.LightGreen : Color.Silver,
						Size = m_root.Size
					};
					if (!expandonlyretrievepos)
					{
						// Mutual recursion with BuildFormulaTree; CreatedFormula ends it when a
						// formula repeats.
						BuildFormulaTree(parentnode);
					}

					nodestack.Push(parentnode);
				}
			}
		}

		/// <summary>
		/// Renders a subtree as inline text. Leaves and texts longer than three characters are
		/// returned as they are. Binary nodes become parenthesised infix, e.g. "&lt;" with children
		/// a and b gives "(a&lt;b)". Other node counts become prefix calls joined with ";", e.g.
		/// "!(x)".
		/// </summary>
		protected string NodeText(NodeBox node)
		{
			if (node.Childs.Count == 0 || node.Text.Length > 3)
				return node.Text;
			if (node.Childs.Count == 2)
				return "(" + NodeText(node.Childs[0]) + node.Text + NodeText(node.Childs[1]) + ")";
			else
			{
				List<string> texts = new List<string>();
				foreach (NodeBox child in node.Childs)
				{
					texts.Add(NodeText(child));
				}
				return node.Text + "(" + String.Join(";", texts.ToArray()) + ")";
			}
		}

		protected void SetNodeValue(NodeBox node)
		{
			
			// Only nodes whose name resolves to a template are relabelled, and the label
			// overwrites any existing text, including a "[t-1]" suffix.
			if (m_propertyTemplate?.GetTemplate(node.Name) != null)
			{
				node.Text = DefaultResultLabel.PositionResultLabel(m_doc).PositionLabel(node.Name, FormatGrading.Middle);
				var formatProvider = m_doc.Culture();
				if (CmbJAJahr.SelectedItem != null)
				{
					// The selected year's value is read from the selected statement by position
					// name and appended on a second line.
					node.Text += String.Format("\n{0}", formatProvider.PositionFormatter(node.Name, FormatGrading.None).Format(((PropertyProvider)CmbJAJahr.SelectedItem)[node.Name], false));
				}
			}
		}
		/// <summary>
		/// Pre-order over the whole subtree.
		/// </summary>
		protected void SetNodeValueRecursive(NodeBox node)
		{
			
			SetNodeValue(node);
			foreach (NodeBox child in node.Childs)
			{
				SetNodeValueRecursive(child);
			}
		}


		public void LoadTemplate()
		{
			// Replaces the template with the global plan template. Read-only double positions are
			// appended to the position list; existing items are not cleared.
			m_propertyTemplate = (PropertyTemplate)Evdavik.Services._GlobalTemplates.GlobalTemplates(Central.Instance).plantemplate;
			foreach (PropertyValueTemplate template in m_propertyTemplate.GetTemplates())
			{
				if (!template.Writeable && template.DataType == typeof(double))
				{
					CmbJAPositions.Items.Add(new JaDataItem(CulturePositionLabel.GetLabel(template.Name), template.Name));
				}
			}
		}

		/// <summary>
		/// Appends each "Ist" entry of the catalog's JA configuration to the position list and
		/// creates or updates its template, then reinitialises the template. Any exception only
		/// prompts a warning, and entries added before the failure stay in place.
		/// </summary>
		public void LoadJAConfigFile()
		{
			//Wenn JA-Config mit ubergeben wird, müssen die Berechnungsvorschriften erstellt werden. Ansonsten reichen die Templates.
			try
			{
				var catalog = Evdavik.Services._CentralServices.Catalog(Central.Instance);

				var jaconfig = catalog.JAConfig();

				foreach (JAConfig.JAData jd in jaconfig.Daten["Ist"].data)
				{
					JaDataItem jdi = new JaDataItem(jd.label, jd.name);
					CmbJAPositions.Items.Add(jdi);
				}

				// check if formula needed
				var jlist = new Dictionary<String, JAConfig.InputLine>();
				foreach (JAConfig.JAData jd in jaconfig.Daten["Ist"].data)
				{
					CreateProperty(m_propertyTemplate, jd, jlist);
				}
			
				m_propertyTemplate.Initialize(); //To Update new properties and formulas
			}
			catch (Exception)
			{
				Evdavik.Services._CentralServices.LocaleConsole(Central.Instance).Prompt("MsgBox.TreViewLoadError", Evdavik.ConsoleCategory.Warning);
			}

		}

		/// <summary>
		/// An existing template is updated in place. A missing one becomes a formula template when
		/// the entry has a non-empty formula and a data template otherwise, and it is filled before
		/// being added. AllowNegative is set only when jlist holds a non-null line for the name.
		/// </summary>
		static void CreateProperty(PropertyTemplate template, JAConfig.JAData jd, Dictionary<String, JAConfig.InputLine> jlist)
		{
			PropertyValueTemplate pt = template.GetTemplate(jd.name);
			if (pt == null)
			{
				if (!string.IsNullOrEmpty(jd.formula))
				{
					pt = new PropertyFormulaTemplate<double>(jd.name, jd.formula);
				}
				else
				{
					pt = new PropertyDataTemplate<double>(jd.name);
				}
				jd.ToTemplate(pt);
				template.AddValue(pt);
			}
			else
			{
				jd.ToTemplate(pt);
			}
			JAConfig.InputLine il = null;
			if (jlist.TryGetValue(jd.name, out il) && il != null)
			{
				pt.SetAttribute<bool>(Evdavik.Sim.Attributes.AllowNegativeAttribute, il.allownegative);
			}
		}

		private void CmbJAPositions_SelectionChangeCommitted(object sender, EventArgs e)
		{
			// Writing the name into m_data triggers the rebuild through m_data_PropertyChanged.
			m_data.SelectedJAPosition = ((JaDataItem)CmbJAPositions.SelectedItem).Name;
		}

		private void CmdSave_Click(object sender, EventArgs e)
		{
			SaveFileDialog sfdSaveTmpFile = new SaveFileDialog();

			sfdSaveTmpFile.Filter = "XML-Dateien (.xml)|*.xml|Alle Dateien (*.*)|*.*";
			sfdSaveTmpFile.FilterIndex = 1;
			sfdSaveTmpFile.Title = "JA-Baum Speichern";
			if (sfdSaveTmpFile.ShowDialog() == DialogResult.OK)
			{
				XmlSerializer serializer = new XmlSerializer(typeof(NodeBox));
				string path = Path.GetDirectoryName(Application.ExecutablePath);

				// create a file and serialize the instance to disk
				FileStream stream = new FileStream(sfdSaveTmpFile.FileName, FileMode.Create);
				// Serialises the tree currently shown; FileMode.Create overwrites an existing
				// file.
				serializer.Serialize(stream, m_root);
				stream.Close();
			}
		}

		private void CmdLoad_Click(object sender, EventArgs e)
		{
			OpenFileDialog ofdSaveTmpFile = new OpenFileDialog();

			ofdSaveTmpFile.Filter = "XML-Dateien (.xml)|*.xml|Alle Dateien (*.*)|*.*";
			ofdSaveTmpFile.FilterIndex = 1;
			ofdSaveTmpFile.Title = "JA-Baum Laden";
			if (ofdSaveTmpFile.ShowDialog() == DialogResult.OK)
			{
				XmlSerializer serializer = new XmlSerializer(typeof(NodeBox));

				// Create a filestream around the file to read data from
				using (FileStream fsRead = new FileStream(ofdSaveTmpFile.FileName, FileMode.Open))
				{
					moveableGrid1.Clear();
					// The loaded tree is not put into TreeRoots, so the next UpdateAll replaces it
					// with the cached or newly built tree.
					m_root = (NodeBox)serializer.Deserialize(fsRead);
					fsRead.Close();
				}
				AddRoot();
			}
		}

		private void UpdateJAWerte()
		{
			// Does nothing until a year is chosen; otherwise it recomputes every node's text,
			// resizes the grid and repaints.
			if (m_data.SelectedJAYear != null)
			{
				SetNodeValueRecursive(m_root);
				moveableGrid1.RecalculateGridSize();
				moveableGrid1.Invalidate();
			}
		}

		private void CmbJAJahr_SelectionChangeCommitted(object sender, EventArgs e)
		{
			// Stores the item's ToString text; the Data setter matches this against Stichtag.Year
			// as text.
			m_data.SelectedJAYear = CmbJAJahr.SelectedItem.ToString();
		}

		private void RadDependencyTree_CheckedChanged(object sender, EventArgs e)
		{
			m_data.DependencyTreeSelected = RadDependencyTree.Checked;
		}

		private void RadFormulaTree_CheckedChanged(object sender, EventArgs e)
		{
			// Both radio buttons write the same flag, so the events raised by the pair agree.
			m_data.DependencyTreeSelected = !RadFormulaTree.Checked;
		}

		private void ChkRebuildTree_CheckedChanged(object sender, EventArgs e)
		{
			m_data.RebuildTreeActivated = ChkRebuildTree.Checked;
		}
		private void ZoomBox_SelectedIndexChanged(object sender, EventArgs e)
		{
			var sel = ZoomBox.SelectedItem;
			// The items are boxed floats added in the constructor.
			if (sel is float)
			{
				this.moveableGrid1.Zoom = (float)sel;
			}
		}

	}


	/// <summary>
	/// Position entry for the combo box: Name is the template key used for matching, and Label is
	/// the displayed text, with the name shown when the label is empty.
	/// </summary>
	public class JaDataItem
	{
		public readonly String Name;
		public readonly String Label;
		public JaDataItem(String label, String name)
		{
			if(label != null)
				Label = label;
			else
				Label = String.Empty;
			Name = name; 
		}

		public override string ToString()
		{
			if (!string.IsNullOrEmpty(Label)) return Label;
			return Name;
		}
	}
}
