/*
 * Property pane that shows an input form for a single selected GraphObject, based on its species'
 * data template. Forms are created lazily by CreatePage and cached in m_forms under the first name
 * returned by the shape template's TemplateToForm. They stay hidden until CurrentVisible makes one
 * of them the only visible child. SetData supplies the number formatter and subscribes to the
 * selection collections. Shapetemplate must be set before a selection with a template name
 * arrives, and the undo stack before forms are built. Each form's control-creation and caption
 * events are passed on through the pane's own events.
 */
using System.Windows.Forms;
using Evdavik.Boxes;
using Evdavik.Undo;
using Evdavik.Properties;
using Evdavik.Styles;

namespace Evdavik.Graph
{
	public class PaneProperties : UserControl, IUndoable, ICultureChanged
	{
		private System.Windows.Forms.Label labelEmpty;
		private System.ComponentModel.IContainer components = null;

		//
		private GraphForms m_forms;
		/// <summary>
		/// Handed to each form when CreatePage builds it, so forms get the stack as it is at that
		/// moment.
		/// </summary>
		private CommandStack m_undo;
		private Control m_Current;
		private ISelectableCollection[] m_Selector;

		public delegate void PropertyControlActivedHandler(DefaultFormInput dfi);
		public event PropertyControlActivedHandler PropertyControlActivated;
		private teldarel.common.NumberFormatter m_nf;
		public event BoxedForm.CreatePropertyControlHandler CreatePropertyControl;
		public event BoxedForm.FormatBoxCaptionHandler FormatBoxCaption;
        private ShapeTemplate m_shapetemplate;

        public ShapeTemplate Shapetemplate
        {
            get { return m_shapetemplate; }
            set { m_shapetemplate = value; }
        }
		#region Constructor / Destructor

		public PaneProperties()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
			m_forms = new GraphForms();
			this.CurrentVisible = this.labelEmpty;
			Basics.ResourceCulture.Handle(this);
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		private void InitializeComponent()
		{
			this.labelEmpty = new System.Windows.Forms.Label();
			this.SuspendLayout();

			//				
			// labelEmpty
			//				
			this.labelEmpty.Dock = System.Windows.Forms.DockStyle.Fill;
			this.labelEmpty.Location = new System.Drawing.Point(0, 3);
			this.labelEmpty.MaximumSize = new System.Drawing.Size(225, 0);
			this.labelEmpty.Name = "labelEmpty";
			this.labelEmpty.Size = new System.Drawing.Size(208, 283);
			this.labelEmpty.TabIndex = 1;
			this.labelEmpty.Text = "Kein Objekt markiert";
			this.labelEmpty.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;

			//
			// This
			//
			this.Controls.Add(this.labelEmpty);
			this.Name = "PaneProperties";
			this.Padding = new System.Windows.Forms.Padding(0, 3, 0, 3);
			this.Size = new System.Drawing.Size(208, 289);
			this.ResumeLayout(false);
		}
		#endregion

		#region Selector changed event (watchdog)

		private void OnSelectionChanged(ISelectedCollection sender, object[] selection)
		{
			if(selection == null)
			{
				this.CurrentVisible = this.labelEmpty;
				return;
			}
			// The empty label covers each case where no single form can be shown: no selection,
			// several objects, a non-GraphObject, or a species without a template or mapped form.
			if (selection.Length != 1)
			{
				this.CurrentVisible = this.labelEmpty;
				return;
			}
			if((selection[0] == null) || (!(selection[0] is GraphObject)))
			{
				this.CurrentVisible = this.labelEmpty;
				return;
			}
			GraphObject graphobject = selection[0] as GraphObject;
			string[] propertyTemplates =
				graphobject.Species.TemplateName == null ? 
				null : this.m_shapetemplate.TemplateToForm(graphobject.Species.TemplateName);
			if(propertyTemplates == null)
			{
				this.CurrentVisible = this.labelEmpty;
				return;
			}
			// CreatePage adds nothing when the object has no template or no input form. The
			// empty label is then shown.
			if (!this.m_forms.ContainsKey(propertyTemplates[0]))
			{
				CreatePage(graphobject,propertyTemplates[0]);
				if (!this.m_forms.ContainsKey(propertyTemplates[0]))
				{
					this.CurrentVisible = this.labelEmpty;
					return;
				}
			}

			IGraphForm igf = this.m_forms[propertyTemplates[0]];
			if(igf is DefaultFormInput)
			{
				DefaultFormInput form = igf as DefaultFormInput;
				OnPropertyControlActivated(form);
				// The activation event fires before the form is bound to the object and the number
				// formatter.
				form.Select(graphobject,m_nf);
			}
			this.CurrentVisible = igf as Control;
		}

		#endregion

		#region Helper

		/// <summary>
		/// Returns the currently visible user control (between the buttonbar and the panel)
		/// </summary>
		private Control CurrentVisible
		{
			get { return this.m_Current; }
			set
			{
				// Hides the previous control and shows the new one, so only one child is visible;
				// null is allowed and simply hides the previous control.
				if (m_Current != value)
				{
					if (m_Current != null)
						m_Current.Visible = false;
					m_Current = value;
					if (m_Current != null)
						m_Current.Visible = true;
				}
			}
		}
		#endregion
		#region Properties

		#region IUndoable Members
		CommandStack IUndoable.UndoStack
		{
			get { return m_undo; }
			set { m_undo = value; }
		}
		#endregion

		private ISelectableCollection[] Selector
		{
			set
			{
				// Compares the array reference, so changing the contents of the same array does
				// not subscribe or unsubscribe anything.
				if (this.m_Selector != value)
				{
					if (m_Selector != null)
					{
						foreach(ISelectableCollection o in m_Selector)
							o.SelectionChanged -= OnSelectionChanged;
					}
					m_Selector = value;
					if (m_Selector != null)
					{
						foreach(ISelectableCollection o in m_Selector)
							o.SelectionChanged += OnSelectionChanged;
					}
					// Any switch of collections resets the pane to the empty label until the next
					// selection event.
					OnSelectionChanged(null,null);
				}
			}
		}
		#endregion

		#region Method: SetData


		public void SetData(ISelectableCollection[] layers, teldarel.common.NumberFormatter nf)
		{
			m_nf = nf;
			this.Selector = layers;
		}
		#endregion
				
		#region Formen

		private void CreatePage(GraphObject obj, string name)
		{
			ProviderTemplate propTempl = obj.Template;
			if (propTempl != null)
			{
                InputForm propForm = this.m_shapetemplate.config.Input[propTempl.Name];
				if (propForm != null)
				{
					DefaultFormInput igf = new DefaultFormInput(propTempl, propForm, this.m_undo);
					igf.CreatePropertyControl += OnCreatePropertyControl;
					igf.FormatBoxCaption += OnFormatBoxCaption;
					igf.Dock = System.Windows.Forms.DockStyle.Fill;
					this.m_forms.Add(name,igf);

					//Übergabe will be called with select
					igf.Visible = false;
					this.Controls.Add(igf);
				}
			}
		}
		#endregion

		#region Culture
		public void OnCultureChanged()
		{
			// Translates the pane title and the empty label, then passes the culture change on to
			// each cached form.
			this.Text = Central.Instance.Get<ILocalizeString>(Sole.Translator)["Properties"];
			this.labelEmpty.Text = Central.Instance.Get<ILocalizeString>(Sole.Translator)["NoSelection"];

			foreach(IGraphForm form in m_forms.Values)
				form.OnCultureChanged();
		}
		#endregion

		protected void OnCreatePropertyControl(string InputFormName,PropertyBindingInformation pbi, PropertyValueTemplate pvt)
		{
			if(CreatePropertyControl != null)
				CreatePropertyControl(InputFormName,pbi,pvt);
		}

		protected void OnPropertyControlActivated(DefaultFormInput dfi)
		{
			if(this.PropertyControlActivated != null)
				this.PropertyControlActivated(dfi);
		}
		protected void OnFormatBoxCaption(string InputFormName, BoxCaptionArgs bca)
		{
			if(FormatBoxCaption != null)
				FormatBoxCaption(InputFormName,bca);
		}
	}
}
