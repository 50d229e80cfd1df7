/*
 * Holds one graph species (name, group, data template name and a list of zoom styles) and works
 * out which style and shape apply to it at a given zoom. Index 0 of the zoom list is a hidden
 * fallback entry, so every public index, count and array is shifted by one against the internal
 * list. OnZoomChanged picks a style name and resolves it through the owning ShapeTemplate.
 * SetCurrentStyle then takes ownership of that style, and UpdateCache reads its "Shape" entry to
 * find a node or edge shape. After XML loading, __ZoomStyle is filled first, and AfterLoad must
 * then supply the template before anything is resolved.
 */
using System.Collections.Generic;
using Evdavik.Properties;
using Evdavik.Styles;

namespace Evdavik.Graph
{
	public class GraphSpecies : IStyledObject
	{
		private string m_name;
		private string m_TemplateName;
		/// <summary>
		/// Internal list whose entry 0 is always the fallback; the constructor and the __ZoomStyle
		/// setter each make sure it is never empty.
		/// </summary>
		private List<ZoomStyle> m_ZoomStyles;

		//Helper
		private GraphShape m_CurrentShape;
		/// <summary>
		/// Style object this species currently owns; it is null after deserialization until a
		/// template resolves a style.
		/// </summary>
		private IStyleClass m_CurrentStyle;
		private string m_SpeciesGroup;
		
		[System.Xml.Serialization.XmlElement("label")]
		public GraphLabel Label;

		public delegate void ZoomStyleAddedHandler(ZoomStyle zs);
		public event ZoomStyleAddedHandler ZoomStyleAdded;
		public event ZoomStyleAddedHandler ZoomStyleRemoved;

		/// <summary>
		/// Parameterless constructor for XML serialization.
		/// </summary>
		public GraphSpecies()
		{
			// Before any template is attached, a private style set is created with line width 1
			// and centered text, so Styles is usable straight away.
			m_CurrentStyle = new StyleEditor.VisualStyles();
			((StyleEditor.VisualStyles)m_CurrentStyle).Owner = this;

			Styles.LineWidth=1f;
			Styles.HorzAlignment=System.Drawing.StringAlignment.Center;
			Styles.VertAlignment=System.Drawing.StringAlignment.Center;

			//Fill a default ZoomStyle - it is hidden.
			m_ZoomStyles = new List<ZoomStyle>();
			ZoomStyle fallback = new ZoomStyle();
			fallback.MinZoom = 0;
			fallback.Style = string.Empty; //fallback style
			m_ZoomStyles.Add(fallback);
		}

		public GraphSpecies(string name)
			: this()
		{
			m_name = name;
		}

		public GraphSpecies(string name, string SpeciesGroup)
			: this()
		{
			m_name = name;
			m_SpeciesGroup = SpeciesGroup;
		}

		[System.Xml.Serialization.XmlAttribute("name")]
		public string Name
		{
			get {return this.m_name;}
			set {m_name = value;}
		}

		[System.Xml.Serialization.XmlAttribute("group")]
		public string Group
		{
			get { return this.m_SpeciesGroup; }
			set { m_SpeciesGroup = value; }
		}
      
		[System.Xml.Serialization.XmlIgnore]
		public string FallBackStyle
		{
			get {return m_ZoomStyles[0].Style;}
		}

		public IStyleClass GetFallBackStyle()
		{
			// Looks up the fallback entry's style name in the owning template's style table.
			return this.m_shapetemplate.styles[FallBackStyle];
		}

		public int IndexOfZoomStyle(ZoomStyle zs)
		{
			// With list [fallback, A, B], IndexOf(B) is 2 and the method returns 1; both the
			// fallback and an unknown style give -1.
			int index = m_ZoomStyles.IndexOf(zs);
			if(index > 0)
				return index - 1;
			return -1;
		}

		public ZoomStyle GetZoomStyle(int index)
		{
			//zs at index 0 contains the fallback Style which we do not want to reveal.
			return m_ZoomStyles[index + 1];
		}

		protected void OnZoomStyleAdded(ZoomStyle zs)
		{
			if(ZoomStyleAdded != null)
			{
				ZoomStyleAdded(zs);
			}
		}

		protected void OnZoomStyleRemoved(ZoomStyle zs)
		{
			if(ZoomStyleRemoved != null)
			{
				ZoomStyleRemoved(zs);
			}
		}

		/// <summary>
		/// Backstore Property for XML serialization. Proxy to m_CurrentZoomStyle. Access via XML
		/// when serializing content.
		/// </summary>
		[System.Xml.Serialization.XmlElement("Style")]
		public ZoomStyle[] __ZoomStyle
		{
			get
			{
				return m_ZoomStyles.ToArray();
			}
			set
			{
				// Detaches and drops the current style, so Styles returns null until a template
				// resolves a new one.
				m_ZoomStyles = new List<ZoomStyle>();
				if(m_CurrentStyle != null)
					((StyleClass)m_CurrentStyle).Owner = null;
				m_CurrentStyle = null;
				if ((value != null) && (value.Length > 0))
				{
					// The first incoming element becomes the fallback entry, not a visible zoom
					// style.
					m_ZoomStyles.AddRange(value);
					// Has an effect only if ShapeTemplate is already set; otherwise AfterLoad
					// triggers the resolution later.
					OnTemplateOrZoomChanged();
				}
				if(m_ZoomStyles.Count == 0)
				{
					//Fill a default ZoomStyle - it is hidden.
					ZoomStyle fallback = new ZoomStyle();
					fallback.MinZoom = 0;
					fallback.Style = string.Empty; //fallback style
					m_ZoomStyles.Add(fallback);
				}
			}
		}

		public void AfterLoad(ShapeTemplate template)
		{
			this.ShapeTemplate = template;
		}

		private void OnTemplateOrZoomChanged()
		{
			if(this.ShapeTemplate != null)
			{
				// Applies the fallback style only when the template actually defines that name, so
				// a missing name leaves the current style as it is.
				if((m_ZoomStyles.Count > 0) && (this.ShapeTemplate.styles.Contains(m_ZoomStyles[0].Style)))
					SetCurrentStyle(this.ShapeTemplate.styles[m_ZoomStyles[0].Style]);
			}
		}

		[System.Xml.Serialization.XmlIgnore]
		public int ZoomStyleCount
		{
			get
			{
				return this.m_ZoomStyles.Count - 1;
			}
		}

		[System.Xml.Serialization.XmlIgnore]
		public ZoomStyle[] ZoomStyles
		{
			get
			{
				//Position 0 contains the fallback style. Dont copy it.
                ZoomStyle[] ret = new ZoomStyle[m_ZoomStyles.Count - 1];
				// With only the fallback present this returns an empty array.
				m_ZoomStyles.CopyTo(1,ret,0,ret.Length);
				return ret;
			}
		}

		public void AddZoomStyle(ZoomStyle z)
		{
			this.m_ZoomStyles.Add(z);
			OnZoomStyleAdded(z);
		}

		public void RemoveZoomStyle(int first, int count)
		{
			//Position 0 contains the fallback style.
			for(int k=first+1;k<first+1+count;k++)
				OnZoomStyleRemoved(m_ZoomStyles[k]);
			this.m_ZoomStyles.RemoveRange(first+1,count);
		}

		protected void SetCurrentStyle(IStyleClass style)
		{
			// Ownership moves: the old style is released before the new one is claimed by this
			// species.
			if(m_CurrentStyle != null)
				((StyleClass)m_CurrentStyle).Owner = null;
			m_CurrentStyle = style;
			if(m_CurrentStyle != null)
				((StyleClass)m_CurrentStyle).Owner = this;
			UpdateCache();
		}

		public void UpdateCache()
		{
			if(m_CurrentStyle != null)
			{
				//parse zoomstyle for shape
				string zsname = (string)m_CurrentStyle[new Style() { key = "Shape" }];
				// If the cached shape already has this name, the lookup is skipped.
				if((m_CurrentShape != null) && (m_CurrentShape.Name == zsname))
				{
					//no changes
					return;
				}

				this.m_CurrentShape = null;
				if(!string.IsNullOrEmpty(zsname))
				{
					if(this.ShapeTemplate.nodeshapes != null)
					{
						NodeShape ns;
						// Node shapes are searched first, then edge shapes; the search runs only
						// when the node table exists. An empty or unknown name leaves the shape
						// null.
						if(this.ShapeTemplate.nodeshapes.TryGetValue(zsname,out ns))
						{
							m_CurrentShape = ns;
						}
						else
						{
							EdgeShape es;
							if(this.ShapeTemplate.edgeshapes.TryGetValue(zsname,out es))
							{
								this.m_CurrentShape = es;
							}
						}
					}
				}
			}
		}

		[System.Xml.Serialization.XmlIgnore]
		public StyleEditor.VisualStyles Styles
		{
			get
			{ 
				return (StyleEditor.VisualStyles)m_CurrentStyle;
			}
		}

		[System.Xml.Serialization.XmlIgnore]
		public GraphShape Shape
		{
			get
			{
				return this.m_CurrentShape;
			}
		}

		[System.Xml.Serialization.XmlIgnore]
		public bool IsNode
		{
			get
			{
				// With no shape resolved, the species counts as a node.
				if(m_CurrentShape == null)
					return true; //default
				return this.m_CurrentShape is NodeShape;
			}
		}

		[System.Xml.Serialization.XmlElement("DataTemplate")]
		public string TemplateName
		{
			get {return m_TemplateName;}
			set {m_TemplateName = value;}
		}

		[System.Xml.Serialization.XmlIgnore]
		public PropertyTemplate Template
		{
			get
			{
				if(string.IsNullOrEmpty(m_TemplateName))
					return null;
				PropertyTemplate template;
				// Returns null both when no template name is set and when the name is missing from
				// the configuration.
				if(this.ShapeTemplate.config.Templates.TryGetValue(m_TemplateName,out template))
					return template;
				return null;
			}
		}

		private ShapeTemplate m_shapetemplate;
		/// <summary>
		/// owner object
		/// </summary>
		[System.Xml.Serialization.XmlIgnore]
		public ShapeTemplate ShapeTemplate
		{
			get {return m_shapetemplate;}
			set
			{
				// Reference comparison, so assigning the same template again does not resolve the
				// style again.
				if(!ReferenceEquals(m_shapetemplate,value))
				{
					m_shapetemplate = value;
					OnTemplateOrZoomChanged();
				}
			}
		}

		public void OnZoomChanged(float newZoom)
		{
			string current = null;
			//Start search from the end (highest zoomfactor first)
			for(int i=m_ZoomStyles.Count-1;i>=0;i--)
			{
				if(newZoom >= m_ZoomStyles[i].MinZoom)
				{
					current = m_ZoomStyles[i].Style;
					break;
				}
			}

			if(m_CurrentStyle != null)
			{
				//Effizienz: Oft wird der gleiche Style gesetzt!
				if(!string.Equals(m_CurrentStyle.ClassName,current,System.StringComparison.OrdinalIgnoreCase))
				{
					SetCurrentStyle(this.ShapeTemplate.styles[current]);
				}
				SetCurrentStyle(this.ShapeTemplate.styles[current]);
			}
		}

		#region IStyledObject Members

		IEnumerable<IStyledObject> IStyledObject.GetChilds()
		{
			// A species has no children, parent or sheet in the style tree; ParentChanged and
			// SheetChanged are not raised anywhere in this class.
			return null;
		}

		IStyledObject IStyledObject.GetParent()
		{
			return null;
		}

		IStyleSheet IStyledObject.GetSheet()
		{
			return null;
		}

		IStyleClass IStyledObject.GetStyle()
		{
			return this.Styles;
		}

		public event ObjectChangedHandler ParentChanged;

		public event ObjectChangedHandler SheetChanged;

		#endregion
	}
}
