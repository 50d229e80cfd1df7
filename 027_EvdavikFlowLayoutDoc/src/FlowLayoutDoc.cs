using System;
using System.Collections.Generic;
using System.Collections;
using System.Linq;
using System.Drawing;
using System.Dynamic;


namespace Evdavik.FlowLayoutDoc
{
    public static class SFlowElement
    {
        /// <summary>
        /// Move the element
        /// </summary>
        /// <param name="f">Element to move</param>
        /// <param name="move">the delta move</param>
        public static void MoveBy(this IFlowElement f, SizeF move)
        {
            f.MoveTo(f.Location + move);
        }
        /// <summary>s
        /// see otheroverload
        /// </summary>
        /// <param name="f"></param>
        /// <param name="dx"></param>
        /// <param name="dy"></param>
        public static void MoveBy(this IFlowElement f, float dx, float dy)
        {
            f.MoveTo(f.Location + new SizeF(dx, dy));
        }
        /// <summary>
        /// Get the rectangle containing the element
        /// </summary>
        /// <param name="f"></param>
        /// <returns></returns>
        public static RectangleF Bounds(this IFlowElement f)
        {
            return new RectangleF(f.Location, f.Size);
        }
        /// <summary>
        ///  Get the Top of the element 
        /// </summary>
        /// <param name="f"></param>
        /// <returns></returns>
        public static float Top(this IFlowElement f)
        {
            return f.Location.Y;
        }

        /// <summary>
        /// Get the Left of the element        
        /// </summary>
        /// <param name="f"></param>
        /// <returns></returns>
        public static float Left(this IFlowElement f)
        {
            return f.Location.X;
        }
        /// <summary>
        /// Get the rectangle of the list 
        /// </summary>
        /// <param name="flowelements"></param>
        /// <returns></returns>
        public static RectangleF BoundingRectangle(this IEnumerable<IFlowElement> flowelements)
        {
            if (!flowelements.Any()) return RectangleF.Empty;
            var r = flowelements.First().Bounds();
            foreach (var e in flowelements.Skip(1))
            {
                r = RectangleF.Union(r, e.Bounds());
            }
            return r;
        }
        /// <summary>
        /// Appliquer un décalage d'affichage
        /// </summary>
        /// <param name="element"></param>Element d'affichage des enfants
        /// <param name="childs"></param> liste des éléments enfants
        public static SizeF InflateAroundChilds(this IFlowElement element, IEnumerable<IFlowElement> childs)
        {
            // An empty list gives an empty rectangle at the origin.
            var child = FlowLayoutDoc.SFlowElement.BoundingRectangle(childs);
            var inflated = SizeF.Empty;
            // Children are shifted only in the negative direction, so they start at 0. The
            // returned size is how far they reach past the element's right or bottom edge.
            if (!element.Bounds().Contains(child))
            {
                if (child.Left < 0)
                {
                    foreach (var e in childs)
                    {
                        e.MoveBy(-child.Left, 0);
                    }
                    child.X = 0;
                }
                if (child.Top < 0)
                {
                    foreach (var e in childs)
                    {
                        e.MoveBy(0, -child.Top);
                    }
                    child.Y = 0;
                }
                inflated.Width = Math.Max(0, child.Right - element.Size.Width);
                inflated.Height = Math.Max(0, child.Bottom - element.Size.Height);
            }
            return inflated;
        }
    }


    /// <summary>
    /// Base class for all selectable element
    /// </summary>
    public abstract class FlowElement : IFlowElement

    {
        private PointF m_location;
        protected SizeF m_size;
        string m_name;
        private string m_tooltip;
        private CellFormat m_cf;
        bool m_wrapafter;

        /// <summary>
        /// Mise en page
        /// </summary>
        /// <param name="l">Arguments de la mise en page</param>
        /// <remarks></remarks>
        public abstract void Layout(FlowLayout l);

        /// <summary>
        /// Get alignement offset
        /// </summary>
        /// <param name="align"></param>
        /// <remarks></remarks>
        public abstract void GetAlignment(AlignArg align);
        /// <summary>
        /// Constructeur par défaut
        /// </summary>
        protected FlowElement()
        {                       
        }

        /// <summary>
        /// Constructeur de base pour les format de cellule
        /// </summary>
        /// <param name="cf">Format de l'élément</param>
        /// <param name="wrapafter">L'élément est une fin ade ligne</param>
        /// <exception cref="ArgumentNullException">Lancé si le format = null</exception>

        public FlowElement(CellFormat cf, bool wrapafter)
        {
            // Only this constructor checks the format. With the default constructor, Format stays
            // null until it is set.
            if (cf == null) throw new ArgumentNullException(nameof(FlowElement) + "." + nameof(cf)); ;
            m_cf = cf;
            this.WrapAfter = wrapafter;
        }

        /// <summary>
        /// Nom de l'élément (unique s'il doit être modifié)
        /// </summary>
        public string Name
        {
            get { return m_name; }
            set { m_name = value; }
        }

        /// <summary>
        /// ToolTip associé à l'élément 
        /// </summary>
        public string ToolTip
        {
            get { return m_tooltip; }
            set { m_tooltip = value; }
        }
       
        /// <summary>
        /// Position de l'élément
        /// </summary>
        public PointF Location
        {
            get { return m_location; }
        }
        /// <summary>
        /// Top coordinate of the element
        /// </summary>
        public float Top
        {
            get { return m_location.Y; }
        }
        /// <summary>
        /// Left coordinate of the element
        /// </summary>
        public float Left
        {
            get { return m_location.X; }
        }

        /// <summary>
        /// Les marges internes de l'élément
        /// </summary>
        protected System.Windows.Forms.Padding InternalPadding
        {
            get { return Format.Padding; }
        }

        /// <summary>
        /// Position interne de l'élément
        /// </summary>
        protected PointF InternalLocation
        {
            get { return new PointF(this.Location.X + Format.Padding.Left, this.Location.Y + Format.Padding.Top); }
        }
        /// <summary>
        /// Position externe de l'élément
        /// </summary>
        protected PointF ExternalLocation
        {
            // This adds the margin on top of the padded inner position.
            get { return InternalLocation + Format.Margin.Size; }
        }

        /// <summary>
        /// Taille interne de l'élément (debut et début des éléments)
        /// </summary>
        protected SizeF InternalSize
        {
            get { return new SizeF(m_size - (SizeF)Format.Padding.Size); }
        }
        /// <summary>
        /// Rectangle englobant l'élément
        /// </summary>
        protected RectangleF InternalRectangle
        {
            get { return new RectangleF(InternalLocation, InternalSize); }
        }

        /// <summary>
        /// Déplacement de l'élément
        /// </summary>
        /// <param name="location">Nouvelle position de l'élément</param>
        public virtual void MoveTo(PointF location)
        {
            // The delta is taken from the old Location before it is replaced, so children keep
            // their relative positions.
            var d = new SizeF(location.X - Location.X, location.Y - Location.Y);
            m_location = location;
            foreach (IFlowElement child in this.ChildElements())
            {
                child.MoveTo(child.Location + d);
            }
        }

        /// <summary>
        /// Taille de l'élément
        /// </summary>
        public SizeF Size
        {
            get { return m_size; }
        }
        /// <summary>
        /// Format de l'élément
        /// </summary>
        public CellFormat Format
        {
            get { return m_cf; }
            set { m_cf = value; }
        }

        /// <summary>
        /// La cellule est une fin de ligne
        /// </summary>
        public bool WrapAfter
        {
            get { return m_wrapafter; }
            set { m_wrapafter = value; }
        }

        /// <summary>
        /// Dessine le fond de l'élément
        /// </summary>
        /// <param name="g">Surface de dessin</param>
        public void DrawBackground(Graphics g)
        {
            // Only a brush set on this format counts; the false argument is passed so the brush is
            // not looked up from a parent format.
            if (Format.GetProperty(CellProp.brush, false) != null)
            {
                var r = new RectangleF(this.Location, this.Size);
                g.FillRectangle(Format.brush, r);
            }
        }
        /// <summary>
        /// Dessine le contenu de l'élément
        /// </summary>
        /// <param name="g">Surface de dessin</param>
        public virtual void Draw(Graphics g)
        {
            DrawBackground(g);
            foreach (IFlowElement child in this.ChildElements())
            {
                child.Draw(g);
            }
        }
        /// <summary>
        /// Dessine les rectangle de débug de l'élément
        /// </summary>
        /// <param name="g">Surface de dessin</param>
        public void DrawDebugFrame(Graphics g)
        {
            RectangleF r = new RectangleF(Location, Size);
            // Dividing by the scale keeps the frame about 2 pixels wide at any zoom.
            using (var pen = new Pen(Color.FromArgb(128, Color.Green), 2 / g.Transform.Elements[0]))
                g.DrawRectangle(pen, r.Left, r.Top, r.Width, r.Height);
            r = new RectangleF(new PointF(this.Location.X + Format.Padding.Left, this.Location.Y + Format.Padding.Top), m_size - (SizeF)Format.Padding.Size);
            using (var pen = new Pen(Color.FromArgb(128, Color.Orange), 2 / g.Transform.Elements[0]))
                g.DrawRectangle(pen, r.Left, r.Top, r.Width, r.Height);

        }

        /// <summary>
        /// Enumère les éléments enfants
        /// </summary>
        /// <returns></returns>
        public virtual IEnumerable<IFlowElement> ChildElements()
        {
            // One shared empty array, so leaf elements do not allocate when enumerated.
            return m_empty;
        }

        /// <summary>
        /// Alignement préféré de l'élément
        /// </summary>
        public virtual LineAlignment PreferedAlignment { get { return LineAlignment.Top; } }

        private static readonly IFlowElement[] m_empty = new IFlowElement[0];

    }

    internal class CharacterRangeElement
    {
        public CharacterRange m_range;
        protected string m_text;

        /// <summary>
        /// Zone de sélection en coordonnée écran
        /// </summary>
        public Region m_rgn;
        /// <summary>
        /// Boite d'encombrement de la sélection
        /// </summary>
        public RectangleF m_rect;

        public int m_line;

        /// <summary>
        /// Crée l'élément
        /// </summary>
        public CharacterRangeElement(string text, int first, int Length)
        {
            m_range = new CharacterRange(first, Length);
            m_text = text;
        }
        /// <summary>
        /// Crée l'élément vide
        /// </summary>
        public CharacterRangeElement(string text, int first)
        {
            m_range = new CharacterRange(first, 0);
            m_text = text;
        }

        public void SetRegion(Region rgn, Graphics g)
        {
            m_rgn = rgn;
            m_rect = rgn.GetBounds(g);
        }

        public int IndexAfter
        {
            get { return m_range.First + m_range.Length; }
            // Setting IndexAfter changes Length and keeps First, so the value must be at least
            // First.
            set { m_range.Length = value - m_range.First; }
        }

        /// <summary>
        /// Texte sélectionné
        /// </summary>
        public string RangeText
        {
            // This throws if the range goes past the end of the text.
            get { return m_text.Substring(m_range.First, m_range.Length); }
        }
        /// <summary>
        /// Premier indice de character
        /// </summary>
        public int First
        {
            get { return m_range.First; }
        }
    }
}
