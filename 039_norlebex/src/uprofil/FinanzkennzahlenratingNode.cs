/*
 * Defines the Finanzkennzahlen rating node for one annual statement, a variant that rates with the
 * rconstants.sup() set, and a small delete button for data lists. The node renders through a
 * RenderFinanzkennzahlenrating paragraph: CreateRenderInfo builds it, and SetData passes it the
 * display flags and a MehrjahresFinanzrating built from the shared weights, the current
 * Jahresabschluss and a rating constant set. The Finanzkennzahlen method is virtual, so a subclass
 * can swap the constant set without touching rendering.
 */
using System;
using System.Windows.Forms;
using System.Drawing;

using Evdavik;
using Evdavik.Render;
using Evdavik.Elements.Chart;
using Evdavik.Elements.Table;
using Evdavik.Algebra;
using Evdavik.Fluctuation;
using Evdavik.BaseCtrl;
using Evdavik.Controls;
using Evdavik.Nodes;
//using Evdavik.Options;
//using Evdavik.Forms;
//using Evdavik.Forms.NodeTypes;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Aggr;
using Evdavik.Documents;
using Evdavik.DropZone;
using Evdavik.Basics;
using Evdavik.Services;
using teldarel.data;
using System.Runtime.Remoting.Contexts;
using Evdavik.Properties;

namespace norlebex.uprofil
{
	/// <summary>
	/// A DataButton preset with the delete image and a fixed 28 by 23 pixel size.
	/// </summary>
	public class DeleteButton<T> : DataButton<T>
	{
		public DeleteButton () : base ()
		{
			Image = norlebex.Properties.Resources.delete_mikro;
			Size = new Size (28, 23);
		}
	}

	[Node ("FRating", "Finanzkennzahlenrating")]
	public class ReportSingleFinanzkennzahlenratingNode : PrintableRenderedNode, IJahresabschlussChild
	{
		[NodeSwitch ("Spaltenauswahl")]
		public ContentDisplay Content { get; set; }

		protected Jahresabschluss ja;

		public string JAID {
			get; set;
		}

		public override NodeID NodeUniqueID {
			get {
				// The string literal yields two backslashes per separator, so JAID "7" and
				// NodeName "FRating" give the ID #JA#\\7\\FRating.
				return new NodeID (String.Format ("#JA#\\\\{0}\\\\{1}", JAID, NodeName));
			}
		}

		private FastWrap<Jahresabschluesse> Jahresabschluesse;

		public ReportSingleFinanzkennzahlenratingNode ()
		{
			// The flags combine to 3, so a new node shows the letter grade and the value but no
			// traffic light or arrow.
			Content = ContentDisplay.ABC | ContentDisplay.Wert;
			// Construction fails with InvalidOperationException whenever the catalog holds an
			// element named RN.Rating, so the two ratings never exist side by side.
			if (Central.Instance.Catalog().ContainsElement ("RN.Rating")) {
				throw new InvalidOperationException ("Finanzrating conflicts with IKRating");
			}
		}

		public override string FullName {
			get {
				// The null-conditional keeps FullName usable before a statement is assigned;
				// base.FullName is then followed only by a trailing space.
				return base.FullName + " " + Jahresabschluss?.jahrgang;
			}
		}

		public Jahresabschluss Jahresabschluss {
			get { return ja; }
			set {
				ja = value;
				// The setter redraws only a form that already exists and is created, so assigning
				// before the form is shown is allowed.
				if (Form != null && Form.Created)
					Form.render ();
			}
		}

		public override Paragraph CreateRenderInfo (bool printing)
		{
			return new Paragraph (new RenderFinanzkennzahlenrating (), this);
		}

		protected virtual MehrjahresFinanzrating Finanzkennzahlen ()
		{
			return new MehrjahresFinanzrating (GewichteFinanzrating.CurrentInstance, ja, teldarel.MJPlanung.FinanzratingFunction.rconstants.fkr ());
		}

		protected override void OnSetDocument ()
		{
			base.OnSetDocument ();
			Jahresabschluesse = teldarel.data.JA.ISTJAHRESABSCHLUESSE.Wrap (m_document);
		}

		public override bool Printable (ref string comment)
		{
			// A null comment means the caller wants no text, so the comment is filled only when
			// one is passed; the node reports itself printable in every case.
			if (comment != null) {
				ja.PrintComment (ref comment);
				// Because the single & evaluates both operands, the rating is computed even when
				// the statement already supplied a comment.
				if (string.IsNullOrEmpty (comment) & double.IsNaN (Finanzkennzahlen().Rating ())) {
					comment = "Nicht alle Werte berechenbar";
				}
			}
			return true;
		}

		public override void SetData (Paragraph ri)
		{
			((RenderFinanzkennzahlenrating)ri [0]).Content = Content;
			((RenderFinanzkennzahlenrating)ri [0]).SetData (Finanzkennzahlen (), new CulturePositionLabel (m_document.Currency()), "");
		}

		/// <summary>
		/// Powers of two let the values combine, for example ABC|Wert|Ampel is 7.
		/// </summary>
		[Flags]
		public enum ContentDisplay
		{
			ABC = 1,
			Wert = 2,
			Ampel = 4,
			Pfeil = 8
		}
	}

	[Node ("FRatingSuP", "FinanzkennzahlenratingSuP")]
	public class ReportSingleFinanzkennzahlenratingNodeSup : ReportSingleFinanzkennzahlenratingNode
	{
		public ReportSingleFinanzkennzahlenratingNodeSup () : base ()
		{
		}
		/// <summary>
		/// Differs from the base node only in rating with the rconstants.sup() constant set instead
		/// of fkr().
		/// </summary>
		protected override MehrjahresFinanzrating Finanzkennzahlen ()
		{
			return new MehrjahresFinanzrating (GewichteFinanzrating.CurrentInstance, ja, teldarel.MJPlanung.FinanzratingFunction.rconstants.sup ());
		}
	}
}
