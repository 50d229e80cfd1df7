/*
 * Provides the graph shape template for the Immo application, held as a single instance in the
 * static OnlyInstance field and built through a private constructor. Initialize registers a
 * boolean "DefaultCreate" attribute and fills the node and edge shape dictionaries with
 * case-insensitive keys. It then deserializes styles, data configuration, species and tools from
 * embedded resource strings into the base class fields. DefaultPath places files in a "config"
 * folder beside the executable, and SaveStyles writes the current stylesheet to a file.
 */
using Evdavik;
using Evdavik.Algebra.Attributes;
using Evdavik.Boxes;
using Evdavik.Graph;
using Evdavik.Properties;
using Evdavik.StyleEditor;
using Evdavik.Styles;
using Evdavik.Tools;
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Windows.Forms;
using System.Xml.Serialization;

namespace norlebex.Immo
{
    public class ShapeTemplate : Evdavik.Graph.ShapeTemplate
    {
        #region Constructor

        private ShapeTemplate()
        {
            Initialize();
        }
        #endregion
        #region Implementation

        /// <summary>
        /// Public and repeatable: each call replaces the shape dictionaries and reloads every
        /// resource.
        /// </summary>
        public void Initialize()
        {
            AttributeRegister<Prop>.IDOf<bool>("DefaultCreate");

            CreateNodeShapes();
            CreateEdgeShapes();
            LoadStyles();
            LoadDataProperties();
            LoadSpecies();
            LoadTools();
        }

        protected void CreateNodeShapes()
        {
            nodeshapes = new Dictionary<string, NodeShape>(StringComparer.InvariantCultureIgnoreCase);
            nodeshapes.Add("Rectangle", new Evdavik.Graph.RectangleShape());
            // The anchor spots are fractions between 0 and 1: the left side at 5/8 of the height,
            // the bottom centre, and the right side at 5/8.
            nodeshapes.Add("TipUpRect", new Evdavik.Graph.TipUpRectShape
            {
                AnchorSpots = new PointF[]
                {
                    new PointF(0,5f/8),
                    new PointF(.5f,1),
                    new PointF(1,5f/8),
                }
            });
            nodeshapes.Add("RoundRectangle", new RoundRectangleShape());
            nodeshapes.Add("Ellipse", new EllipseShape());
        }

        protected void CreateEdgeShapes()
        {
            edgeshapes = new Dictionary<string, EdgeShape>(StringComparer.InvariantCultureIgnoreCase);
            edgeshapes.Add("Line", new LineShape("Line"));
        }

        protected void LoadStyles()
        {
            XmlSerializer ser = new XmlSerializer(typeof(VisualStyleSheet));
            var reader = new StringReader(Properties.Resources.styles);
            var stylesheet = (VisualStyleSheet)ser.Deserialize(reader);
            reader.Close();
            styles = stylesheet;
        }

        protected void LoadDataProperties()
        {
            XmlSerializer ser = new XmlSerializer(typeof(TemplateConfig));
            var reader = new StringReader(Properties.Resources.dataconfig);
            config = (TemplateConfig)ser.Deserialize(reader);
            // The factory supplies one template, which exposes GraphObject's OID property.
            config.CreateTemplates(() => new PropertyValueTemplate[]
            {
                new PropertyPropertyTemplate(typeof(GraphObject).GetProperty("OID"), null)
            });
        }

        protected void LoadSpecies()
        {
            var reader = new StringReader(Properties.Resources.species);
            // Unlike the other loaders, this one is handed the template itself along with the
            // reader.
            species = SpeciesConfig.Load(reader, this);
        }

        protected void LoadTools()
        {
            var ser = new XmlSerializer(typeof(ToolDefinition));
            var reader = new StringReader(Properties.Resources.tools);
            this.tools = (ToolDefinition)ser.Deserialize(reader);
            reader.Close();
        }

        /// <summary>
        /// FileMode.Create replaces an existing file. The cast throws InvalidCastException if
        /// styles is not a StyleSheet.
        /// </summary>
        public void SaveStyles(string filename)
        {
            using (var stream = File.Open(filename, FileMode.Create))
            {
                TextWriter w = new StreamWriter(stream, Encoding.UTF8);
                ((StyleSheet)styles).Save(w);
                stream.Close();
            }
        }

        public override string DefaultPath(string filename)
        {
            // For example, "styles.xml" resolves to the startup folder, then config, then
            // styles.xml.
            return Path.Combine(Path.Combine(Application.StartupPath, "config"), filename);
        }
        #endregion

        /// <summary>
        /// Created when the type is first used, so the constructor's Initialize runs at that point.
        /// </summary>
        public static ShapeTemplate OnlyInstance = new ShapeTemplate();

    }
}
