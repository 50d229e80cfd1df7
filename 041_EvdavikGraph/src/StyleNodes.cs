/*
 * Builds tree nodes for a style editor: one node per graph species, with a child node for each of
 * its zoom styles. Each node names the editor pages it uses and moves style values between its
 * style object and the controls on a form page. ToForm writes stored values into every
 * IStyleControl on the form or one level down. FromForm reads those same controls into a new
 * dictionary and stores it back. Species nodes keep their children in step with the species' zoom
 * styles by handling its added and removed events.
 */
using System.Collections.Generic;

using System.Windows.Forms;

using Evdavik.Styles;
using Evdavik.StyleEditor;
using Evdavik.Properties;
using Evdavik.Boxes;

namespace Evdavik.Graph
{
//--------------------------------------------------------------------------------

    public class RootNode:TreeNode
    {
        #region protected inst vars

        /// <summary>
        /// May be null, in which case ToForm and FromForm do nothing.
        /// </summary>
        protected IStyleClass m_styles;

        #endregion

        #region constructors

        public RootNode(string text, IStyleClass styles) : base(text)
        {
            m_styles = styles;
        }

        #endregion

        #region public virtual methods

        /// <summary>
        /// The base node offers no edit pages.
        /// </summary>
        public virtual string[] EditPages() { return new string[0]; }

        public virtual void ToForm(string page, Control form)
        {
            if (m_styles != null)
            {
                IStyleControl sec;
                // Casts to BaseStyleClass, so an IStyleClass of any other type throws
                // InvalidCastException here.
                IDictionary<string, StyleValue> styles = ((BaseStyleClass)m_styles).StoredValues();
                // The search covers the form's direct children and their direct children only; a
                // style control nested three levels down is never filled.
                foreach (Control pageControl in form.Controls)
                {
                    if ((sec = pageControl as IStyleControl) != null)
                    {
                        sec.SetSelectedValue(styles);
                    }
                    else if (pageControl.Controls.Count > 0)
                    {
                        foreach (Control pc in pageControl.Controls)
                        {
                            if (pc is IStyleControl)
                            {
                                ((IStyleControl)pc).SetSelectedValue(styles);
                            }
                        }
                    }
                }
            }
        }


        public virtual void FromForm(string page, Control form)
        {
            if (m_styles != null)
            {
                IStyleControl sec;
                // Starts empty on every call, so it holds only the entries that the found controls
                // write into it.
                Dictionary<string, StyleValue> styles = new Dictionary<string,StyleValue>();
                foreach (Control pageControl in form.Controls)
                {
                    if ( (sec = pageControl as IStyleControl)!= null)
                    {
                        sec.GetSelectedValue(styles);
                    }   
                    else if (pageControl.Controls.Count > 0)
                    {
                        foreach (Control pc in pageControl.Controls)
                        {
                            if (pc is IStyleControl)
                            {
                                ((IStyleControl)pc).GetSelectedValue(styles);
                            }
                        }
                    }
                }
                ((BaseStyleClass)m_styles).StoreValues(styles);
            }

        }

        #endregion
     }

//--------------------------------------------------------------------------------
    internal class SpeciesNode : RootNode
    {
        #region private inst vars

        private readonly GraphSpecies m_specie;
		private readonly ShapeTemplate m_template;

		#endregion 

        #region public properties

        public GraphSpecies Specie { get { return m_specie; } }

		#endregion 

        #region constructors


		/// <summary>
		/// The base gets the species name, but Text is replaced by the label right away.
		/// </summary>
		public SpeciesNode(GraphSpecies specie, IStyleClass styles,ShapeTemplate template) : base(specie.Name, styles)
        {
            Text = specie.Label.Current();
            m_specie = specie;
			m_template = template;
			// Existing zoom styles become child nodes before the handlers are attached, so each
			// one is added once.
			foreach (ZoomStyle zs in specie.ZoomStyles)
            {
                OnZoomAdded(zs);
            }
            // Tree icons are looked up by species name in the TreeView's ImageList.
            ImageKey = specie.Name;
            SelectedImageKey = specie.Name;
			m_specie.ZoomStyleAdded += OnZoomAdded;
            m_specie.ZoomStyleRemoved += OnZoomRemoved;
		}

		#endregion 

		#region event handlers

        protected void OnZoomAdded(ZoomStyle zs)
        {
            Nodes.Add(new ZoomNode(zs, m_styles));
        }

        protected void OnZoomRemoved(ZoomStyle zs)
        {
            // Child nodes were added in the same order as the species' zoom styles, so the style's
            // position in that list is also its node's position.
            int index = m_specie.IndexOfZoomStyle(zs);
            Nodes.RemoveAt(index);
        }

		#endregion

		#region public methods

 //--------------------------------------------------------------------------------

        public override void ToForm(string page, Control form)
        {
            // Fills all style controls first, then does the setup for the given page.
            base.ToForm (page, form);
            if (page == "PageZoom")
            {
                // Looked up by control name among the form's top-level controls.
                ZoomStepControl zsc = form.Controls["zoomStepControl1"] as ZoomStepControl;
                zsc.SetSpecies(m_specie, m_template);
            }
            else if (page == "PageFont")
            {
                EditFont ef = (EditFont)form.Controls["EditFont1"];
                PropertyTemplate template = m_specie.Template;

                ef.DataItemBox.Items.Clear();
                // An empty entry is placed first, ahead of the property names.
                ef.DataItemBox.Items.Add(string.Empty);
                foreach (PropertyValueTemplate pt in template.GetTemplates())
                {
                    // Lists only value-type or string properties; for example an int or DateTime
                    // property is listed and a collection property is not.
                    if (pt.DataType.IsValueType || pt.DataType == typeof(string))
                    {
                        ef.DataItemBox.Items.Add(pt.Name);
                    }
                }
            }
        }

 //--------------------------------------------------------------------------------

        public override string[] EditPages()
        {
            // Node species get the Fill page and other species get the Line page; both get Zoom
            // and Font.
            if (m_specie.IsNode)
            {
                return new string[] { "PageZoom", "PageFont", "PageFill" };
            }
            return new string[] { "PageZoom", "PageFont", "PageLine" };
        }

		#endregion
	}

//--------------------------------------------------------------------------------

    internal class ZoomNode : RootNode
    {
        #region protected inst vars

        protected ZoomStyle m_zoom;

        #endregion 

        #region constructors

        /// <summary>
        /// The "0.#%" format multiplies by 100 and keeps at most one decimal: a MinZoom of 0.5
        /// shows "&gt;= 50%", and 0.1234 shows "&gt;= 12.3%".
        /// </summary>
        public ZoomNode(ZoomStyle zoom, IStyleClass style) : base(string.Format(">= {0:0.#%}", zoom.MinZoom), style)
        {
            m_zoom = zoom;
            m_zoom.ZoomModified += OnZoomModified;
        }

        /// <summary>
        /// Detaches the handler when the node is finalized.
        /// </summary>
        ~ZoomNode()
        {
            m_zoom.ZoomModified -= OnZoomModified;
        }

		#endregion 

        #region public methods

        /// <summary>
        /// Left empty, so a zoom node does not load stored values into the form, although the
        /// inherited FromForm still saves them.
        /// </summary>
        public override void ToForm(string page, Control form)
        {
        }

        public void OnZoomModified()
        {
            // Uses the same format as the constructor, so the label follows changes to MinZoom.
            Text = string.Format(">= {0:0.#%}", m_zoom.MinZoom);
        }

        public override string[] EditPages()
        {
            return new string[] { "PageLine", "PageFont" };
        }

        #endregion
    }
}
