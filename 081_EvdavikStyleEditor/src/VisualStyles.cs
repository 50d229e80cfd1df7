/*
 * Defines the concrete style class and style sheet used by the editor, together with their XML
 * shape. VisualStyles exposes each visual setting (line, text, fill, font, shadow, shape,
 * gradient, hatch, arrow caps) as a typed property. Each property reads or writes the inherited
 * StyleClass store through a Style key and casts the result to its type. Derived styles nest as
 * child Style elements, and VisualStyleSheet writes its root styles as Style elements under a
 * StyleSheet root. The Font property combines several stored values into one System.Drawing.Font
 * and splits a given font back into them.
 */
using System.Linq;
using Evdavik.Styles;
using System.Drawing;
using System.ComponentModel;
using System.Drawing.Drawing2D;
using System.Xml.Serialization;

namespace Evdavik.StyleEditor
{
    [XmlType("Style")]
    public class VisualStyles : StyleClass
    {
        [XmlElement("Style")]
        public VisualStyles[] __DerivedClasses__
        {
            get
            { 
                return DerivedClasses.Cast<VisualStyles>().ToArray();
            }
            set
            { base.DerivedClasses = value; }
        }
        /// <summary>
        /// A style value by key name (e.g. styles["Gradient"]): set on this class or inherited; null when it is not
        /// set anywhere (no default value, so an unset gradient or hatch reads as none).
        /// </summary>
        public dynamic this[string key]
        {
            get { return NonDefaultGetValue(new Style() { key = key })?.Value; }
            // Writes go through the base's Style-keyed indexer, the same path the typed properties
            // use.
            set { this[new Style() { key = key }] = value; }
        }
        /// <summary>
        /// Shared key objects are used by the properties just below them. From FillColor onward,
        /// each access builds a fresh Style with the key string instead.
        /// </summary>
        public static Style LineWidthStyle = new Style() { key = "LineWidth" };
        /// <summary>
        /// DefaultValue is metadata only: the getters never apply it, but XmlSerializer leaves out
        /// a property whose value equals it.
        /// </summary>
        [Evdavik.Styles.Style]
        [DefaultValue(1.0f)]
        public float LineWidth
        { 
            get
            {
                // There is no fallback: whatever the base indexer returns for the key is cast
                // directly to float.
                return (float)(this[LineWidthStyle]); 
            }
            set
            {
                this[LineWidthStyle] = value;
            
            }
        }
        public static Style LineStyleStyle = new Style() { key = "LineStyle" };
        [Evdavik.Styles.Style]
        [DefaultValue(DashStyle.Solid)]
        public DashStyle LineStyle
        {
            get
            {
                return (DashStyle)(this[LineStyleStyle]);
            }
            set
            {
                this[LineStyleStyle] = value;

            }
        }
        public static Style LineColorStyle = new Style() { key = "LineColor" };
        [Evdavik.Styles.Style]
        [DefaultValue(typeof(Color), "Black")]
        public Color LineColor
        {
            get
            {
                return (Color)this[LineColorStyle];
            }
            set
            {
                this[LineColorStyle] = value;
            }
        }
        public static Style TextColorStyle = new Style() { key = "TextColor" };
        [Evdavik.Styles.Style]
        [DefaultValue(typeof(Color), "Black")]
        public Color TextColor
        {
            get
            {
                return (Color)this[TextColorStyle];
            }
            set
            {
                this[TextColorStyle] = value;
            }
        }
        public static Style HorzAlignmentStyle = new Style() { key = "HorzAlignment" };
        [Evdavik.Styles.Style]
        public StringAlignment HorzAlignment
        {
            get
            {
                return (StringAlignment)this[HorzAlignmentStyle]; 
            }
            set
            {
                this[HorzAlignmentStyle] = value;
            }
        }
        public static Style VertAlignmentStyle = new Style() { key = "VertAlignment" };
        [Evdavik.Styles.Style]
        public StringAlignment VertAlignment
        {
            get
            {
                return (StringAlignment)this[VertAlignmentStyle];
            }
            set
            { this[VertAlignmentStyle] = value; }
        }
        [Evdavik.Styles.Style]
        [DefaultValue(typeof(Color), "White")]
        public Color FillColor
        {
            get
            {
                return (Color)this[new Style() { key="FillColor"}];
            }
            set
            {
                this[new Style() { key = "FillColor" }] = value;
            }
        }
        [Evdavik.Styles.Style]
        public Bitmap Background
        {
            get
            {
                return (Bitmap)this[new Style() { key = "Background" }];
            }
            set
            {
                this[new Style() { key = "Background" }] = value;
            }
        }
        [Evdavik.Styles.Style]
        [DefaultValue("Arial")]
        public string FontName
        {
            get
            {
                return (string)this[new Style() { key = "FontName" }];
            }
            set
            {
                this[new Style() { key = "FontName" }] = value;
            }
        }
        [Evdavik.Styles.Style]
        [DefaultValue(10.0f)]
        public float FontSize
        {
            get
            {
                return (float)this[new Style() { key = "FontSize" }];
            }
            set
            {
                this[new Style() { key = "FontSize" }] = value;
            }
        }
        [Evdavik.Styles.Style]
        [DefaultValue(false)]
        public bool Bold
        {
            get
            {
                return (bool)this[new Style() { key = "Bold" }];
            }
            set
            {
                this[new Style() { key = "Bold" }] = value;
            }
        }
        [Evdavik.Styles.Style]
        [DefaultValue(false)]
        public bool Italic
        {
            get
            {
                return (bool)this[new Style() { key = "Italic" }];
            }
            set
            {
                this[new Style() { key = "Italic" }] = value;
            }
        }
        [Evdavik.Styles.Style]
        [DefaultValue(false)]
        public bool Underline
        {
            get
            {
                return (bool)this[new Style() { key = "Underline" }];
            }
            set
            {
                this[new Style() { key = "Underline" }] = value;
            }
        }
        [Evdavik.Styles.Style]
        [DefaultValue(typeof(Font),"Arial, 10")]
        public Font Font
        {
            get
            {
                // A new Font is built on every read from FontName, FontSize and the three style
                // flags, and the caller owns it. For example, Bold and Underline true with Italic
                // false give FontStyle.Bold | FontStyle.Underline.
                FontStyle fontStyle = FontStyle.Regular;

                if (Bold) fontStyle |= FontStyle.Bold;
                if (Italic) fontStyle |= FontStyle.Italic;
                if (Underline) fontStyle |= FontStyle.Underline;
                float fontSize = FontSize;
                // Font's constructor rejects a size of zero or below with ArgumentException, so
                // such a stored size falls back to 10 points.
                if (fontSize <= 0)
                    fontSize = 10;

                return new System.Drawing.Font(FontName, fontSize, fontStyle);
            }
            set
            {
                // Only members that differ are written, so values that are already equal are not
                // written again. Strikeout is not kept. Size is stored as given, in whatever unit
                // the font uses, but the getter reads it back as points.
                if (FontName != value.Name)
                    FontName = value.Name;
                if (FontSize != value.Size)
                    FontSize = value.Size;

                if (Bold != value.Bold)
                    Bold = value.Bold;

                if (Underline != value.Underline)
                    Underline = value.Underline;

                if (Italic != value.Italic)
                    Italic = value.Italic;
            }
        }
        [Evdavik.Styles.Style]
        public Color ShadowColor
        {
            get
            {
                return (Color)this[new Style() { key = "ShadowColor" }];
            }
            set
            {
                this[new Style() { key = "ShadowColor" }] = value;
            }
        }
        [Evdavik.Styles.Style]
        public int ShadowTransparency
        {
            get
            {
                return (int)this[new Style() { key = "ShadowTransparency" }];
            }
            set
            {
                this[new Style() { key = "ShadowTransparency" }] = value;
            }
        }
        [Evdavik.Styles.Style]
        public float ShadowOffset
        {
            get
            {
                return (float)this[new Style() { key = "ShadowOffset" }];
            }
            set
            {
                this[new Style() { key = "ShadowOffset" }] = value;
            }
        }
        [Evdavik.Styles.Style]
        public int Deepness
        {
            get
            {
                return (int)this[new Style() { key = "Deepness" }];
            }
            set
            {
                this[new Style() { key = "Deepness" }] = value;
            }
        }
        /// <summary>
        /// This value is stored under the lower-case key "shape", and Gradient and Hatch below
        /// likewise use "gradient" and "hatch".
        /// </summary>
        [Evdavik.Styles.Style]
        public string Shape
        {
            get
            {
                return (string)this[new Style() { key = "shape" }];
            }
            set
            {
                this[new Style() { key = "shape" }] = value;
            }
        }
        [Evdavik.Styles.Style]
        public LinearGradientMode Gradient
        {
            get
            {
                return (LinearGradientMode)this[new Style() { key = "gradient" }];
            }
            set
            {
                this[new Style() { key = "gradient" }] = value;
            }
        }
        [Evdavik.Styles.Style]
        public HatchStyle Hatch
        {
            get
            {
                return (HatchStyle)this[new Style() { key = "hatch" }];
            }
            set
            {
                this[new Style() { key = "hatch" }] = value;
            }
        }
        [Evdavik.Styles.Style]
        public Color FillForeground
        {
            get
            {
                return (Color)this[new Style() { key = "FillForeground" }];
            }
            set
            {
                this[new Style() { key = "FillForeground" }] = value;
            }
        }
        /// <summary>
        /// Holds a CustomLineCaps value, the same kind that the ArrowStyle preview draws.
        /// </summary>
        [Evdavik.Styles.Style]
        public CustomLineCaps ArrowStart
        {
            get
            {
                return (CustomLineCaps)this[new Style() { key = "ArrowStart" }];
            }
            set
            {
                this[new Style() { key = "ArrowStart" }] = value;
            }
        }
        [Evdavik.Styles.Style]
        public CustomLineCaps ArrowEnd
        {
            get
            {
                return (CustomLineCaps)this[new Style() { key = "ArrowEnd" }];
            }
            set
            {
                this[new Style() { key = "ArrowEnd" }] = value;
            }
        }
    }
    /// <summary>
    /// Serialized as a StyleSheet root element. XmlInclude lets XmlSerializer accept VisualStyles
    /// where base types are declared.
    /// </summary>
    [XmlRoot("StyleSheet")]
    [XmlInclude(typeof(VisualStyles))]
    public class VisualStyleSheet : StyleSheet
    {
        [XmlElement("Style")]
        public VisualStyles[] Styles
        {
            get
            {
                // Returns only the root styles, each cast to VisualStyles; nested styles come out
                // through each style's __DerivedClasses__. Assigning the property passes the array
                // to the base SetStyles, which is how deserialization restores the sheet.
                return m_rootstyles.Values.Cast<VisualStyles>().ToArray();
            }
            set
            {
                base.SetStyles(value);
            }
        }
    }
}
