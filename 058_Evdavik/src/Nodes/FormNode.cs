using DDT;
using IDropTarget = DDT.IDropTarget;
using Evdavik.AppComposition.Markup;
using Evdavik.Commands;
using Evdavik.Commands.FavHistNav;
using Evdavik.Documents;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Render;
using Evdavik.Services;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Printing;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;

namespace Evdavik.Nodes
{
    /// <summary>
    /// Treeview node link to a windows form
    /// </summary>
    public class FormNode : TreeNode, HistNav.INavigateTarget, IDragDropNode, IDropTargetSibling, Evdavik.BaseCtrl.IHelpPage
    {
        /// <summary>
        /// Titletext is an external Resource ID for a multiline/multilanguage help text displayed in the TextForm
        /// </summary>
        protected int m_titeltext;

        /// <summary>
        /// Controller of data transfer between form and data model
        /// </summary>
        protected Transferer m_transfer;

        /// <summary>
        /// Set through the disabled property so the italic node font follows the flag; CanEnter and
        /// Printable both refuse a disabled node.
        /// </summary>
        protected bool m_disabled;
        protected bool m_grayed;
        protected string m_NodeName;
        /// <summary>
        /// Created lazily on the first SetAttribute and keyed case-insensitively, so "Help" and
        /// "help" name the same entry.
        /// </summary>
        protected Dictionary<string, object> m_attributes;
        protected IDocument m_document;

        /// <summary>
        /// RemoveMeEventHandler is called by child Node the user wants us to go away
        /// </summary>
        /// <param name="sender"></param>
        public delegate void RemoveMeEventHandler(FormNode sender, bool Delete);

        /// <summary>
        /// Raised by OnRemoveMe; the flag tells the listener whether the node is to be deleted or
        /// only removed.
        /// </summary>
        public event RemoveMeEventHandler RemoveMe;

        public delegate void RenamedEventHandler(FormNode sender);

        /// <summary>
        /// Static, so one handler receives renames from every FormNode in every tree.
        /// </summary>
        public static event RenamedEventHandler Renamed;

        public delegate void ReportCreatedEventHandler(FormNode sender, Report report);

        /// <summary>
        /// Raised by SendReport for every report GetReport produces, so a listener sees each node's
        /// report once during a tree walk.
        /// </summary>
        public event ReportCreatedEventHandler ReportCreated;

        /// <summary>
        /// c'tor
        /// </summary>
        /// <param name="text">textlabel displayed on treeview node</param>
        /// <param name="image">image index to treeview node icon</param>
        /// <param name="doc">document context</param>
        public FormNode(string text, int image, IDocument doc) : base(text, image, image)
        {
            // Goes through the Document setter, so the one-time rule and OnSetDocument apply here
            // too.
            Document = doc;
        }

        /// <summary>
        /// c'tor
        /// </summary>
        public FormNode() : base()
        {
        }

        public virtual object GetAttribute(string key)
        {
            if (m_attributes == null) return null;
            // A missing key gives null, the same as a stored null value.
            if (!m_attributes.TryGetValue(key, out object rval)) return null;
            return rval;
        }

        public virtual void SetAttribute(string key, object value)
        {
            if (m_attributes == null) m_attributes = new Dictionary<string, object>(StringComparer.InvariantCultureIgnoreCase);
            m_attributes[key] = value;
        }

        public string buttontext
        {
            get 
            {
                // An empty stored value counts as unset and falls back to the node text.
                string rval = GetAttribute("ButtonText")?.ToString( );
                if (!string.IsNullOrEmpty(rval)) return rval;
                return this.Text;
            }
            set
            {
                SetAttribute("ButtonText", value);
            }
        }

        /// <summary>
        /// setting required disables node? reset to enable
        /// </summary>
        public bool disabled
        {
            get => m_disabled;
            set
            {
                m_disabled = value;
                if (!value)
                {
                    // A null NodeFont makes the node use the tree's own font again.
                    NodeFont = null;
                }
                else
                {
                    if (TreeView != null)
                    {
                        // The italic font copies the tree font when the node is already in a tree;
                        // otherwise a fixed 8pt Arial is used.
                        NodeFont = new System.Drawing.Font(TreeView.Font, System.Drawing.FontStyle.Italic);
                    }
                    else
                    {
                        NodeFont = new System.Drawing.Font("Arial", 8, System.Drawing.FontStyle.Italic);
                    }
                }
            }
        }

        /// <summary>
        /// underlying document containing user data
        /// </summary>
        public Evdavik.Documents.IDocument Document
        {
            get { return m_document; }
            set
            {
                // Setting the same document again is ignored. Only the first real assignment is
                // accepted, and it also forwards the document to child render documents.
                if (m_document != value)
                {
                    if (m_document != null) throw new InvalidOperationException(string.Format("Can Set Value of Document in Node {0} only once", Text));
                    if (value == null) throw new InvalidOperationException(string.Format("Cannot Delete Document in FormNode {0}", Text));
                    m_document = value;
                    OnSetDocument();
                }
            }
        }

        public Color DTBackColor
        {
            get { return this.BackColor; }
            set { this.BackColor = value; }
        }

        public Rectangle DTBounds
        {
            get { return Bounds; }
        }

        public virtual string FullName
        {
            get
            {
                return Text;
            }
        }

        public string this[string child]
        {
            get
            {
                // The indexer ignores its argument and always returns the help page.
                return helppage;
            }
        }

        public bool grayed 
        {
            get => m_grayed;
            set
            {
                m_grayed = value;
                // Setting grayed to false forces black text and discards any other ForeColor.
                ForeColor = value ? Color.Gray : Color.Black;
            }
        }

        public string HeaderText
        {
            get {
                string rval = GetAttribute("Header")?.ToString( );
                if (!string.IsNullOrEmpty(rval)) return rval;
                return this.Text;
            }
            set
            {
                SetAttribute("Header", value);
            }
        }

        public string helppage
        {
            get
            {
                string rval = GetAttribute("Help")?.ToString( );
                if (!string.IsNullOrEmpty(rval)) return rval;
                return Text;
            }
            set
            {
                SetAttribute("Help", value);
            }
        }

        protected NodeCreator InCreation 
        {
            get;
            set;
        }

        public string InfoText
        {
            get
            {
                return GetAttribute("Info")?.ToString( );
            }
            set 
            {
                SetAttribute("Info", value);

            }
        }

        public virtual string NavigationID
        {
            // Navigation identity comes from NodeName alone, so two nodes in one document with the
            // same NodeName look like one target.
            get { return NodeUniqueID.name; }
        }

        public virtual string NavigationName
        {
            get { return NodeName; }
        }

        string HistNav.INavigateTarget.ShortName { get { return NavigationName; } }

        string HistNav.INavigateTarget.ImageKey { get { return XImageKey; } }

        /// <summary>
        /// Recordingname is unique within the document
        /// </summary>
        public string NodeName
        {
            get { return m_NodeName; }
            set { m_NodeName = value; }
        }

        public virtual NodeID NodeUniqueID
        {
            // A new NodeID is built on every call from the current NodeName and document.
            get { return new NodeID(NodeName, m_document); }
        }

        public string tabtext
        {
            get 
            {
                string rval = GetAttribute("TabText")?.ToString( );
                if (!string.IsNullOrEmpty(rval)) return rval;
                // Falls back to buttontext, which in turn falls back to Text, so the chain is
                // TabText, then ButtonText, then Text.
                return buttontext; 
            }
            set {
                SetAttribute("TabText", value);
            }
        }

        public int TitelTextIndex
        {
            get { return m_titeltext; }
        }

        /// <summary>
        /// Zugriff auf das ImageKey, wenn zuvor nur das Imageindex gesetzt wurde
        /// </summary>
        /// <remarks>
        /// Bei der Navigationsnavigation muss bei NavigateTo(Node) das ImageKey aufgelöst werden
        /// Bei TreeNodes ist der Zugriff auf ein ImageKey nur möglich, wenn ImageKey gesetzt wurde
        /// Im Programmcode wird jedoch z. T. nur das ImageIndex für die Nodes gesetzt.
        /// Das ist potenziell fehleranfällig. XImageKey ergänzt hier, da es, wenn ImageKey nicht gesetzt wurde
        /// das ImageKey aus der Imagelist holt
        /// </remarks>
        private string XImageKey
        {
            get
            {
                // An ImageKey set explicitly wins. Without one, the index is looked up in the
                // tree's image list, so Images.Keys must have an entry at ImageIndex.
                if (string.IsNullOrEmpty(ImageKey) && ImageIndex >= 0)
                if (TreeView?.ImageList != null) return TreeView.ImageList.Images.Keys[ImageIndex];
                return ImageKey;
            }
        }


        public virtual float zoom
        {
            get
            {
                return 1.0F;
            }
            set
            {
                // Base nodes have a fixed zoom of 1; only subclasses that override this accept a
                // new value.
                throw new NotSupportedException();
            }
        }

        /// <summary>
        /// static method overload to create a node without instantiating a template from Resources\AppTemplates.xml
        /// </summary>
        /// <param name="nc">NodeCreator</param>
        /// <param name="a">AppNode - defining the Node and its childs</param>
        /// <returns>FormNode</returns>
        public static FormNode CreateNode(NodeCreator nc, AppNode a)
        {
            CreationResult cres = CreationResult.None;
            return CreateNode(nc, a, CreationMode.SkipTemplate , ref cres);
        }


        /// <summary>
        /// This method is used by the Applicationprototype.xml initalizer to create the initial navigation tree
        /// </summary>
        /// <param name="nc">NodeCreator - information structure for node creation</param>
        /// <param name="a">AppNode - prototype description of node to create</param>
        /// <param name="CreationMode">CreationMode - handling of templates during creation</param>
        /// <returns>FormNode - the created node</returns>
        public static FormNode CreateNode(NodeCreator nc, AppNode a, CreationMode CreationMode)
        {
            CreationResult cres = CreationResult.None;
            return CreateNode(nc, a, CreationMode, ref cres);
        }


        /// <summary>
        /// This method is used by the Applicationprototype.xml initalizer to create the initial navigation tree
        /// </summary>
        /// <param name="nc">NodeCreator - information structure for node creation</param>
        /// <param name="a">AppNode - prototype description of node to create</param>
        /// <param name="CreationMode">CreationMode - handling of templates during creation</param>
        /// <param name="CreationResult">CreationResult - way to return status information creation cancel</param>
        /// <returns>FormNode - the created node</returns>
        /// <remarks>The static method AppSetupExtension.CreateNode(a,errhandler)</remarks>
        public static FormNode CreateNode(NodeCreator nc, AppNode a, CreationMode CreationMode, ref CreationResult CreationResult)
        {
            try
            {
                // The concrete node type is resolved from the AppNode; the cast throws if it is
                // not a FormNode, and the outer catch reports that.
                FormNode node = (FormNode)Evdavik.Services.AppSetupExtension.CreateNode(a, nc.ErrorHandler);
                CreationResult = CreationResult.None;
                if (node != null)
                {
                    node.Text = a.Label;
                    node.ImageKey = a.ImageKey;
                    node.SelectedImageKey = a.ImageKey;

                    if (!string.IsNullOrEmpty(a.Header)) node.HeaderText = a.Header;
                    if (!string.IsNullOrEmpty(a.Info)) node.InfoText = a.Info;
                    if (!string.IsNullOrEmpty(a.ButtonText)) node.buttontext = a.ButtonText;
                    if (!string.IsNullOrEmpty(a.HelpPage)) node.helppage = a.HelpPage;

                    node.NodeName = a.ID;
                    // Assigned after Text so the italic font is applied to a node that already has
                    // its label.
                    node.disabled = a.Disabled;
                    node.grayed = a.Grayed;
                    //print Template name only if defined
                    if (!string.IsNullOrEmpty(a.Report)) node.SetAttribute("Report", a.Report);

                    //only things wrapped inside a template shall be instantiated
                    if (CreationMode == CreationMode.SkipTemplate)
                        if ((bool?)node.GetAttribute("IsChildTemplate") == true)
                        {
                            CreationResult = CreationResult.SkippedTemplate;
                            return null;
                        }

                    //once descendents a template has been found continue with next mode
                    if ((bool?)node.GetAttribute("IsChildTemplate") == true) CreationMode = CreationMode.SkipTemplate;

                    //nodes always collected in a subcollection are skipped, unless instantiate Mode is set
                    if (a.ChildNodes != null)
                    {
                        CreationResult cr = CreationResult.None;
                        foreach (AppNode anode in a.ChildNodes)
                        {
                            FormNode child = FormNode.CreateNode(nc, anode, CreationMode, ref cr);
                            //child==null, if an error occured or an optional child (Template) is skipped on CreationMode=SkipTemplateMode
                            if (child != null)
                                node.Nodes.Add(child);
                            else
                                if (cr == CreationResult.SkippedTemplate) node.SetAttribute("ChildTemplate", anode);
                        }
                    }

                    //assign switches of AppNode to public fields and properties
                    try
                    {
                        // Each switch writes a public field or property with the same name,
                        // converted to that member's type. The first failing switch ends creation;
                        // the error is reported below and no node is returned.
                        foreach (AppNodeSwitch sw in a.Switches)
                        {
                            FieldInfo fi = node.GetType().GetField(sw.MemberName, BindingFlags.Instance | BindingFlags.Public);
                            if (fi != null)
                            {
                                object value = sw.GetObjectValue(fi.FieldType);
                                fi.SetValue(node, value);
                            }
                            PropertyInfo pi = node.GetType().GetProperty(sw.MemberName, BindingFlags.Instance | BindingFlags.Public);
                            if (pi != null)
                            {
                                object value = sw.GetObjectValue(pi.PropertyType);
                                pi.SetValue(node, value, null);
                            }
                        }
                    }
                    catch (Exception)
                    {
                        throw;
                    }

                    // InCreation stays set while the Document setter runs, so OnSetDocument
                    // overrides can read the NodeCreator.
                    node.InCreation = nc;

                    // Checked only after the children are built; the exception is caught below, so
                    // this node comes back as null and the error is reported.
                    if (nc.Doc == null) throw new InvalidOperationException("NodeCreator.Document not set");
                    node.Document = nc.Doc;

                    node.InCreation = null;
                    CreationResult = CreationResult.Successfull;

                    return node;
                }
            }
            catch (Exception exc)
            {
                nc.ReportError(a, exc);
            }

            // Reached when AppSetupExtension returns null or creation throws; both report None
            // rather than SkippedTemplate.
            CreationResult = CreationResult.None;
            return null;

        }


        public virtual HeadedPrintDocument createprintdoc(PageSettings page, int maximumpages)
        {
            ParagraphCreationArguments args = new ParagraphCreationArguments(true,Document);
            Report rep = GetTreeReport(args);
            // No sections across the whole subtree means there is nothing to print, so null is
            // returned instead of an empty document.
            if (rep.Sections.Count() == 0) return null;

            HeadedPrintDocument dp = new HeadedPrintDocument(null);
            // Orientation follows the page settings; without page settings the report is printed
            // portrait.
            rep.SetPrintDocument(dp, page != null && page.Landscape ? Microsoft.VisualBasic.TriState.True : Microsoft.VisualBasic.TriState.False);
            rep.SetDocument(m_document);
            if (page != null) dp.DefaultPageSettings = page;

            return dp;
        }

        public virtual Paragraph CreateRenderInfo(bool printing)
        {
            return null;
        }

        public enum CreationMode
        {
            SkipTemplate,
            InstantiateTemplate
        };

        public enum CreationResult
        {
            None,
            SkippedTemplate,
            Successfull
        }



        public virtual void Activate()
        {
        }


        public virtual void AfterEnter(NavigationEventArgs args)
        {
        }

        public virtual void AfterLeave(NavigationEventArgs args)
        {
        }

        public virtual string AppTitle()
        {
            return null;
        }

        public virtual void BeforeEnter(NavigationEventArgs args)
        {
            OnBeforeEnter();
        }

        public virtual void BeforeLeave(NavigationEventArgs args)
        {
        }

        public virtual bool CanEnter()
        {
            return !this.disabled;
        }

        public virtual bool CanLeave()
        {
            // Leaving always succeeds: a failed validation or save is reported inside Save but
            // does not block navigation.
            Save();
            return true;
        }

        public bool ContainsTables()
        {
            TableRenderInfo[] tables = GetTables();
            return (tables != null ? tables.Length != 0 : false);
        }

        public virtual Control control()
        {
            return null;
        }

        public virtual bool Copyable()
        {
            return true;
        }

        public FormNode CreateChildNode()
        {
            AppNode a = GetAttribute("ChildTemplate") as AppNode;
            if (a == null) return null;

            // Outside creation a plain NodeCreator for this document is used. The new child gets a
            // ChildNodeCreator wrapping it, and EndCreation clears that later.
            NodeCreator nc = InCreation != null ? InCreation : new NodeCreator(m_document);
            FormNode node = CreateNode(nc, a, CreationMode.InstantiateTemplate);
            if (node != null) node.InCreation = new ChildNodeCreator(m_document, nc);
            return node;
        }

        public virtual void Deactivate()
        {
        }

        /// <summary>
        /// Root nodes have depth 1. Every ancestor must be a FormNode, or the cast throws.
        /// </summary>
        public int deep()
        {
            if (Parent == null)
                return 1;
            else
                return ((FormNode)Parent).deep() + 1;
        }

        public IDropTarget DragDropParent()
        {
            return (IDropTarget)Parent;
        }

        public void EndCreation()
        {
            InCreation = null;
        }

        public IReadOnlyList<childType> FindChild<childType>( bool IncludeMyself = false ) where childType : class
        {
            var list = new List<childType>( );
            if ( IncludeMyself ) {
                childType result = this as childType;
                if ( result != null ) list.Add( result );
            }

            this.FindChild( list );

            return list;
        }

        private void FindChild<childType>(List<childType> list) where childType : class
        {
            foreach ( FormNode node in this.Nodes.Cast<FormNode>( ) ) {
                childType result = node as childType;
                if ( result != null ) list.Add( result );
                node.FindChild( list );
            }
        }

        public virtual FormNode FindNode(NodeSearchArg arg)
        {
            // Only searched when the search's document matches this node's; a search without a
            // document therefore matches only nodes whose Document is null.
            if (arg.Document == this.Document && arg.NodePath.Count > 0)
            {
                // The whole joined path is compared against this node's name alone,
                // case-insensitively in the current culture. Depth-first, so the first match wins.
                if (string.Equals(NodeUniqueID.name, arg.NodeID, StringComparison.CurrentCultureIgnoreCase)) return this;
                var list = new List<FormNode>( );
                foreach (FormNode node in this.Nodes.Cast<FormNode>())
                {
                    FormNode result = node.FindNode(arg);
                    if (result!=null) list.Add(result);
                }
                if (list.Count>0) return list[0];
            }
            return null;
        }

        public FormNode FindNodeByName(string name)
        {
            return NodeResolver.FindNode(name, this);
        }

        protected FormNode FindParentOfType(FormNode child, System.Type ParentType)
        {
            for (FormNode parent = child; parent!=null; parent = (FormNode)parent.Parent)
                 if (ParentType.IsInstanceOfType(parent)) return parent;
            return null;
        }

        public virtual void FromForm()
        {
            // Transfer needs both a transferer and a live control; a node without a form silently
            // does nothing.
            if (m_transfer != null && TryGetControl() != null) m_transfer.FormToData();
        }

        public virtual DataObject GetCopyDataObject()
        {
            // Base control() returns null, so subclasses without a form throw here.
            Control ctl = control();
            Rectangle ctlrect = ctl.ClientRectangle;
            Bitmap bitmap = new Bitmap(ctlrect.Width, ctlrect.Height);
            ctl.DrawToBitmap(bitmap, ctlrect);
            return new DataObject(bitmap);
        }

        public virtual ParagraphDefinition GetParagraph()
        {
            object item = GetAttribute("Report");
            if (item == null) return null;
            return Paragraphs.GetItem(item.ToString());
        }

        public virtual Report GetReport(ParagraphCreationArguments args)
        {
            ParagraphDefinition def = GetParagraph();
            // A named Report paragraph takes precedence. Otherwise the legacy CreateRenderInfo is
            // used, and a null result still gives an empty Report.
            if (def != null) return SendReport( new Report(def.CreateParagraph(args)));

            //call legacy method that does not return a paragraph
            Paragraph p = CreateRenderInfo(args.Printing);
            if (p == null) return SendReport( new Report());
            return SendReport( new Report(p));
        }


        public virtual object GetSelectedTable()
        {
            throw new NotSupportedException("no table object");
        }

        public virtual TableRenderInfo[] GetTables()
        {
            return null;
        }

        public virtual Report GetTreeReport(ParagraphCreationArguments args)
        {
            Report rinfo = GetReport(args);
            // Child reports are appended in tree order after this node's own report, so the output
            // follows the tree depth-first.
            foreach (FormNode node in this.Nodes.Cast<FormNode>()) rinfo.Append(node.GetTreeReport(args));
            return rinfo;
        }

        public bool GotoNode(string name)
        {
            try
            {
                FormNode child = this.FindNodeByName(name);
                if (child == null) return false;
                child.NavigateTo();
                return true;
            }
            catch (Exception exc)
            {
                Evdavik.Services._CentralServices.ErrorHandler(Central.Instance).ReportError(exc);
                return false;
            }
        }

        public bool HasDragDropParent()
        {
            return Parent is IDropTarget;
        }

        /// <summary>
        /// prüft, ob der Knoten in der genannten Parent-Hierarchie von diesem enthalten ist
        /// </summary>
        /// <param name="node"></param>
        /// <returns></returns>
        public bool HasParent(TreeNode node)
        {
            if (this == node) return true;
            if (Parent == null) return false;
            return ((FormNode)Parent).HasParent(node);
        }

        public virtual string heading()
        {
            // HeaderText never returns null, because it falls back to Text; so this always returns
            // HeaderText.
            if (HeaderText == null) return Text;
            else return HeaderText;
        }

        public virtual Image HomeImage()
        {
            return null;
        }

        public virtual bool IsTableSelected()
        {
            return false;
        }

        public virtual bool IsValid()
        {
            return true;
        }

        private void NavigateTo()
        {
            if (TreeView != null) TreeView.SelectedNode = this;
        }

        public virtual void OnBeforeEnter()
        {
        }


        public virtual bool OnLeavingTree(NavigationEventArgs args)
        {
            return true;
        }

        protected void OnRemoveMe(bool delete)
        {
            RemoveMe?.Invoke(this,delete);
        }

        protected virtual void OnSetDocument()
        {
            foreach (IRenderDocument child in this.Nodes.OfType<IRenderDocument>())
                child.SetDocument(m_document);
        }

        public virtual bool Printable(ref string comment)
        {
            return !disabled;
        }

        /// <summary>
        /// Tauscht die gelesenen Daten gemäss dem Transfererprinzip gegen die Anzeige im Dialog
        /// </summary>
        public void Refresh()
        {
            // Saves the form into the data first, then redraws the form from the data, so edits
            // are not lost.
            FromForm();
            ToForm();
        }

        public virtual void Rename(string newtext)
        {
            this.Text = newtext;
            Renamed?.Invoke(this);
        }

        public bool Save()
        {
            try
            {
                // Validating always returns true in the base class, so only an exception stops
                // FromForm here.
                if (Validating())
                {
                    FromForm();
                    return true;
                }
                return false;
            }
            catch (Exception exc)
            {
                Evdavik.Services._CentralServices.ErrorHandler(Central.Instance).ReportError(exc);
                return false;
            }
        }

        protected Report SendReport(Report rep)
        {
            ReportCreated?.Invoke(this, rep);
            return rep;
        }

        /// <summary>
        /// verschiebt alle ImageIndex in der Darstellung um den Offset
        /// ist erforderlich, wenn mehrere Dokumente mit unterschiedlich aufgebauten Imagelisten geöffnet werden
        /// </summary>
        /// <param name="offset"></param>
        public void SetImageIndexOffset(int offset)
        {
            // Shifts this node and its whole subtree, for example offset 10 turns index 2 into 12.
            // ImageKey values are left unchanged.
            ImageIndex += offset;
            SelectedImageIndex += offset;
            foreach (FormNode child in this.Nodes.Cast<FormNode>()) child.SetImageIndexOffset(offset);
        }

        /// <summary>
        /// Setzt Tooltiptexxt gemäss Nodeklasse, mit der die Node intitialisiert wurde
        /// </summary>
        [Conditional("DEBUG")]
        private void SetToolTipHelper()
        {
            ToolTipText = this.GetType().FullName;
            var attribute = this.GetType().GetCustomAttribute<NodeAttribute>();
            if (attribute != null) ToolTipText = string.Concat(attribute.Name, "|", attribute.Description, " | ", ToolTipText);
        }


        public virtual void ToForm()
        {
            if (m_transfer != null && TryGetControl() != null) m_transfer.DataToForm();
        }

        public virtual void ToPreview()
        {
        }

        public virtual Control TryGetControl()
        {
            return control();
        }

        static readonly MethodInfo s_onValidating = typeof(Control).GetMethod("OnValidating", BindingFlags.NonPublic | BindingFlags.Instance),
            s_onValidated = typeof(Control).GetMethod("OnValidated", BindingFlags.NonPublic | BindingFlags.Instance);
        public virtual bool Validating()
        {
            ContainerControl ctrl = TryGetControl() as ContainerControl;
            if (ctrl != null && ctrl.CausesValidation)
            {
                // Validate(), which Mono does not implement: the focused control and each of its parents below the page validate, innermost
                // first (an entry still in its box is taken; a grid ends its cell's edit, a refused one is cancelled; in its new row, where Mono's
                // EndEdit adds and moves on to another new row, the cell is committed into the row's item, which Mono has added already)
                Control c = ctrl;
                while (c is ContainerControl cc && cc.ActiveControl != null) c = cc.ActiveControl;
                var e = new System.ComponentModel.CancelEventArgs();
                for (; c != null && c != ctrl && !e.Cancel; c = c.Parent)
                    if (c.CausesValidation)
                    {
                        if (c is DataGridView g)
                            if (g.CurrentCellAddress.Y == g.NewRowIndex) g.CommitEdit(DataGridViewDataErrorContexts.Commit); else if (!g.EndEdit()) g.CancelEdit();
                        s_onValidating.Invoke(c, new object[] { e });
                        if (!e.Cancel) s_onValidated.Invoke(c, new object[] { EventArgs.Empty });
                    }
            }
            return true;
        }

        public TreeNode VeryLastNode()
        {
            // Navigation steps through levels 1 to 3 only; a deeper node hands off to its level-3
            // ancestor.
            if (deep() > 3)
                return ((FormNode)Parent).VeryLastNode();
            if (PrevNode == null)
                return Parent;
            else
            {
                // Walks down the last children of the previous sibling until level 3 or a leaf,
                // which gives the visually previous node.
                for (TreeNode result = PrevNode; result != null; result = result.LastNode)
                {
                    if (((FormNode)result).deep() == 3)
                        return result;
                    if (result.LastNode == null)
                        return result;
                }
            }
            return null;
        }

        public TreeNode VeryNextNode()
        {
            if (deep() > 3)
                return ((FormNode)Parent).VeryNextNode();

            // Only levels 1 and 2 step down into children; a level-3 node moves on to its next
            // sibling or an ancestor's sibling.
            if (FirstNode != null && deep() < 3)
                return FirstNode;

            TreeNode result = this;
            while (result != null)
                if (result.NextNode == null) result = result.Parent; else return result.NextNode;

            return null;
        }

        public virtual bool Zoomable()
        {
            return false;
        }
    }
}
