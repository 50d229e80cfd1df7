/*
 * Shows and edits a set of numeric risk-rating parameters on a Windows Forms page hosted by an
 * options form. When the page loads, it copies values from the object returned by
 * SimOptions.RisikoOptions() into text boxes and check boxes. When the host raises ApplyClicked,
 * OnApply parses each box back with Double.Parse and writes the result into that same options
 * object. The ShowPoD check box is filled from SimOptions.UIOptions but written back to the risk
 * options object. A culture change re-translates only the ShowPoD caption and the page title.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Evdavik.BasicApp;
using Evdavik.Basics;
using Evdavik.Documents;
using Evdavik.Aggr;
using Evdavik.Algebra;
// using norlebex.uprofil.data;
using teldarel.data;



namespace teldarel.rating
{
	/// <summary>
	/// Implements ICultureChanged so that ResourceCulture.Handle, called in the constructor, can
	/// hand the page to the culture mechanism, which reaches it through OnCultureChanged below.
	/// </summary>
	public class GesamtratingExpertPage : System.Windows.Forms.UserControl, Evdavik.ICultureChanged
	{
		/// <summary>
		/// Each TextBox holds one double option as text; the Load handler fills it with ToString()
		/// and OnApply reads it back with Double.Parse, so the box and the option are linked only
		/// through those two methods.
		/// </summary>
		private System.Windows.Forms.TextBox BadInfluence;
		private System.Windows.Forms.TextBox BadInfluenceWeight;
		private System.Windows.Forms.TextBox Beta;
		private System.Windows.Forms.TextBox EKQmean;
		private System.Windows.Forms.TextBox Epsilon;
		private System.Windows.Forms.GroupBox GroupBox1;
		private System.Windows.Forms.GroupBox GroupBox3;
		private System.Windows.Forms.Label Label10;
		private System.Windows.Forms.Label Label11;
		private System.Windows.Forms.Label Label12;
		private System.Windows.Forms.Label Label13;
		private System.Windows.Forms.Label Label14;
		private System.Windows.Forms.Label Label15;
		private System.Windows.Forms.Label Label16;
		private System.Windows.Forms.Label Label17;
		private System.Windows.Forms.Label Label18;
		private System.Windows.Forms.Label Label19;
		private System.Windows.Forms.Label Label20;
		private System.Windows.Forms.Label Label3;
		private System.Windows.Forms.Label Label4;
		private System.Windows.Forms.Label Label5;
		private System.Windows.Forms.Label Label9;
		private System.Windows.Forms.TextBox p1;
		private System.Windows.Forms.TextBox p2;
		private System.Windows.Forms.TextBox Pod3;
		private System.Windows.Forms.TextBox Pod4;
		private System.Windows.Forms.TextBox PoD5;
		private System.Windows.Forms.TextBox PodMax;
		/// <summary>
		/// Mirrors the methode2003 flag of the risk options; it is the only option besides ShowPoD
		/// shown as a check box instead of a number.
		/// </summary>
		private System.Windows.Forms.CheckBox Rating2003;
		private System.Windows.Forms.TextBox rfaktor;
		private System.Windows.Forms.TextBox rpotenz;
		/// <summary>
		/// Filled from SimOptions.UIOptions.ShowPoD, both in the constructor and again in the Load
		/// handler, but OnApply stores it in the RisikoOptions object.
		/// </summary>
		private System.Windows.Forms.CheckBox ShowPoD;

		/// <summary>
		/// InitializeComponent here never assigns this container, so it stays null and the null
		/// check in Dispose skips it.
		/// </summary>
		private System.ComponentModel.IContainer components;

		/// <summary>
		/// The page does not keep the form reference; it only uses it to subscribe OnApply to the
		/// form's ApplyClicked event.
		/// </summary>
		public GesamtratingExpertPage(Evdavik.BasicApp.FormOptions form)
		{
			//
			// Required for Windows Form Designer support
			//

			Load+=new EventHandler(GesamtratingExpertPage_Load);
			
			// Must run before the ShowPoD assignment below, because the check box object is
			// created here; the Load subscription above can come first because Load fires only
			// later, when the control is first shown.
			InitializeComponent();

			form.ApplyClicked +=new ApplyClickedHandler(OnApply);
			// Passes the page, an ICultureChanged implementer, to the culture handling, which is
			// the route by which OnCultureChanged gets called.
			ResourceCulture.Handle(this);
			
			// Gives the check box its value straight after construction, before the page is shown
			// and Load repeats the same assignment.
			ShowPoD.Checked = SimOptions.UIOptions.ShowPoD;
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			// Only the managed child container is released here, and only on an explicit Dispose;
			// finalizer calls pass false and go straight to the base class.
			if (disposing && components != null)
				components.Dispose();
			base.Dispose(disposing);
		}

		private void GesamtratingExpertPage_Load(object sender, EventArgs e)
		{
			// In the designer, the runtime option sources are not read, so the boxes keep the
			// empty text set in InitializeComponent.
			if (!this.DesignMode)
			{
				ShowPoD.Checked = SimOptions.UIOptions.ShowPoD;
				// ToString here and Double.Parse in OnApply both use the current thread culture,
				// so a value such as 0.5 appears as "0,5" under a German culture and parses back
				// to 0.5, as long as the culture is the same at load and at apply.
				IRisikoOptions opt = SimOptions.RisikoOptions();
				Beta.Text= opt.Beta.ToString();
				PoD5.Text= opt.PoDRelevanz5.ToString();
				Pod4.Text= opt.PoDRelevanz4.ToString();
				Pod3.Text= opt.PoDRelevanz3.ToString();
				Epsilon.Text= opt.epsilon.ToString();
				BadInfluence.Text= opt.BadInfluence.ToString();
				BadInfluenceWeight.Text= opt.BadInfluenceWeight.ToString();
				p1.Text= opt.p1.ToString();
				p2.Text= opt.p2.ToString();
				EKQmean.Text= opt.ekqmean.ToString();
				PodMax.Text= opt.podmax.ToString();
				rfaktor.Text= opt.rfaktor.ToString();
				rpotenz.Text= opt.rpotenz.ToString();
				// The only boolean option on the page besides ShowPoD, copied as is into the check
				// box.
				Rating2003.Checked=opt.methode2003;
			}
		}

		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent ()
		{
			// Every child control is created before SuspendLayout and before any property is set;
			// the Controls.AddRange calls further down fix which container each control belongs
			// to.
			this.GroupBox1 = new System.Windows.Forms.GroupBox();
			this.Label3 = new System.Windows.Forms.Label();
			this.PoD5 = new System.Windows.Forms.TextBox();
			this.ShowPoD = new System.Windows.Forms.CheckBox();
			this.Label18 = new System.Windows.Forms.Label();
			this.EKQmean = new System.Windows.Forms.TextBox();
			this.PodMax = new System.Windows.Forms.TextBox();
			this.p2 = new System.Windows.Forms.TextBox();
			this.p1 = new System.Windows.Forms.TextBox();
			this.Label16 = new System.Windows.Forms.Label();
			this.Label17 = new System.Windows.Forms.Label();
			this.Label14 = new System.Windows.Forms.Label();
			this.Pod3 = new System.Windows.Forms.TextBox();
			this.Label13 = new System.Windows.Forms.Label();
			this.Pod4 = new System.Windows.Forms.TextBox();
			this.Epsilon = new System.Windows.Forms.TextBox();
			this.Label4 = new System.Windows.Forms.Label();
			this.Beta = new System.Windows.Forms.TextBox();
			this.Label5 = new System.Windows.Forms.Label();
			this.Label9 = new System.Windows.Forms.Label();
			this.Rating2003 = new System.Windows.Forms.CheckBox();
			this.rpotenz = new System.Windows.Forms.TextBox();
			this.Label20 = new System.Windows.Forms.Label();
			this.Label19 = new System.Windows.Forms.Label();
			this.rfaktor = new System.Windows.Forms.TextBox();
			this.GroupBox3 = new System.Windows.Forms.GroupBox();
			this.Label11 = new System.Windows.Forms.Label();
			this.Label10 = new System.Windows.Forms.Label();
			this.Label12 = new System.Windows.Forms.Label();
			this.Label15 = new System.Windows.Forms.Label();
			this.BadInfluenceWeight = new System.Windows.Forms.TextBox();
			this.BadInfluence = new System.Windows.Forms.TextBox();
			// Layout stays suspended while positions and sizes are set, and resumes at the end of
			// the method in child-to-parent order: GroupBox1, GroupBox3, then the page.
			this.GroupBox1.SuspendLayout();
			this.GroupBox3.SuspendLayout();
			this.SuspendLayout();
			// 
			// GroupBox1
			// 
			this.GroupBox1.Controls.AddRange(new System.Windows.Forms.Control[] {
																					this.Label3,
																					this.PoD5,
																					this.ShowPoD,
																					this.Label18,
																					this.EKQmean,
																					this.PodMax,
																					this.p2,
																					this.p1,
																					this.Label16,
																					this.Label17,
																					this.Label14,
																					this.Pod3,
																					this.Label13,
																					this.Pod4,
																					this.Epsilon,
																					this.Label4,
																					this.Beta,
																					this.Label5,
																					this.Label9,
																					this.Rating2003});
			// GroupBox1 holds both check boxes and the ten text boxes from PoD5 to Epsilon,
			// stacked with a label column at x = 8 and an input column at x = 152.
			this.GroupBox1.Location = new System.Drawing.Point(2, 0);
			this.GroupBox1.Name = "GroupBox1";
			this.GroupBox1.Size = new System.Drawing.Size(234, 272);
			this.GroupBox1.TabIndex = 14;
			this.GroupBox1.TabStop = false;
			// 
			// Label3
			// 
			this.Label3.Location = new System.Drawing.Point(8, 72);
			this.Label3.Name = "Label3";
			this.Label3.Size = new System.Drawing.Size(132, 16);
			this.Label3.TabIndex = 34;
			this.Label3.Text = "PD für Relevanz 5";
			// 
			// PoD5
			// 
			this.PoD5.Location = new System.Drawing.Point(152, 70);
			this.PoD5.Name = "PoD5";
			this.PoD5.Size = new System.Drawing.Size(76, 20);
			this.PoD5.TabIndex = 33;
			this.PoD5.Text = "";
			// 
			// ShowPoD
			// 
			this.ShowPoD.Location = new System.Drawing.Point(12, 12);
			this.ShowPoD.Name = "ShowPoD";
			this.ShowPoD.Size = new System.Drawing.Size(188, 24);
			this.ShowPoD.TabIndex = 32;
			this.ShowPoD.Text = "PD beim Rating anzeigen";
			// 
			// Label18
			// 
			this.Label18.Location = new System.Drawing.Point(8, 200);
			this.Label18.Name = "Label18";
			this.Label18.Size = new System.Drawing.Size(132, 16);
			this.Label18.TabIndex = 28;
			this.Label18.Text = "EKQmean";
			// 
			// EKQmean
			// 
			this.EKQmean.Location = new System.Drawing.Point(152, 202);
			this.EKQmean.Name = "EKQmean";
			this.EKQmean.Size = new System.Drawing.Size(76, 20);
			this.EKQmean.TabIndex = 10;
			this.EKQmean.Text = "";
			// 
			// PodMax
			// 
			this.PodMax.Location = new System.Drawing.Point(152, 136);
			this.PodMax.Name = "PodMax";
			this.PodMax.Size = new System.Drawing.Size(76, 20);
			this.PodMax.TabIndex = 7;
			this.PodMax.Text = "";
			// 
			// p2
			// 
			this.p2.Location = new System.Drawing.Point(152, 180);
			this.p2.Name = "p2";
			this.p2.Size = new System.Drawing.Size(76, 20);
			this.p2.TabIndex = 9;
			this.p2.Text = "";
			// 
			// p1
			// 
			this.p1.Location = new System.Drawing.Point(152, 158);
			this.p1.Name = "p1";
			this.p1.Size = new System.Drawing.Size(76, 20);
			this.p1.TabIndex = 8;
			this.p1.Text = "";
			// 
			// Label16
			// 
			this.Label16.Location = new System.Drawing.Point(8, 138);
			this.Label16.Name = "Label16";
			this.Label16.Size = new System.Drawing.Size(132, 16);
			this.Label16.TabIndex = 22;
			this.Label16.Text = "PD max eines Risikos";
			// 
			// Label17
			// 
			this.Label17.Location = new System.Drawing.Point(8, 158);
			this.Label17.Name = "Label17";
			this.Label17.Size = new System.Drawing.Size(158, 16);
			this.Label17.TabIndex = 24;
			this.Label17.Text = "Potenz  Höchstschadenadj.";
			// 
			// Label14
			// 
			this.Label14.Location = new System.Drawing.Point(8, 114);
			this.Label14.Name = "Label14";
			this.Label14.Size = new System.Drawing.Size(132, 16);
			this.Label14.TabIndex = 16;
			this.Label14.Text = "PD für Relevanz 3";
			// 
			// Pod3
			// 
			this.Pod3.Location = new System.Drawing.Point(152, 114);
			this.Pod3.Name = "Pod3";
			this.Pod3.Size = new System.Drawing.Size(76, 20);
			this.Pod3.TabIndex = 6;
			this.Pod3.Text = "";
			// 
			// Label13
			// 
			this.Label13.Location = new System.Drawing.Point(8, 92);
			this.Label13.Name = "Label13";
			this.Label13.Size = new System.Drawing.Size(132, 16);
			this.Label13.TabIndex = 14;
			this.Label13.Text = "PD für Relevanz 4";
			// 
			// Pod4
			// 
			this.Pod4.Location = new System.Drawing.Point(152, 92);
			this.Pod4.Name = "Pod4";
			this.Pod4.Size = new System.Drawing.Size(76, 20);
			this.Pod4.TabIndex = 5;
			this.Pod4.Text = "";
			// 
			// Epsilon
			// 
			this.Epsilon.Location = new System.Drawing.Point(152, 246);
			this.Epsilon.Name = "Epsilon";
			this.Epsilon.Size = new System.Drawing.Size(76, 20);
			this.Epsilon.TabIndex = 12;
			this.Epsilon.Text = "";
			// 
			// Label4
			// 
			this.Label4.Location = new System.Drawing.Point(8, 220);
			this.Label4.Name = "Label4";
			this.Label4.Size = new System.Drawing.Size(140, 28);
			this.Label4.TabIndex = 11;
			// This label spans two lines (height 28) and stands next to the Beta box, while the
			// Epsilon box sits below at y = 246.
			this.Label4.Text = "Gewicht des Simulations- Result im Gesamtrating";
			// 
			// Beta
			// 
			this.Beta.Location = new System.Drawing.Point(152, 224);
			this.Beta.Name = "Beta";
			this.Beta.Size = new System.Drawing.Size(76, 20);
			this.Beta.TabIndex = 11;
			this.Beta.Text = "";
			// 
			// Label5
			// 
			this.Label5.Location = new System.Drawing.Point(8, 250);
			this.Label5.Name = "Label5";
			this.Label5.Size = new System.Drawing.Size(147, 16);
			this.Label5.TabIndex = 12;
			this.Label5.Text = "Epsilon für Risikobewertung";
			// 
			// Label9
			// 
			this.Label9.Location = new System.Drawing.Point(8, 180);
			this.Label9.Name = "Label9";
			this.Label9.Size = new System.Drawing.Size(153, 16);
			this.Label9.TabIndex = 26;
			this.Label9.Text = "Potenz Relevanzadjustierung";
			// 
			// Rating2003
			// 
			this.Rating2003.Location = new System.Drawing.Point(12, 36);
			this.Rating2003.Name = "Rating2003";
			this.Rating2003.Size = new System.Drawing.Size(178, 30);
			this.Rating2003.TabIndex = 3;
			this.Rating2003.Text = "Rating nach Methode 2003 (RIKO Vers. 1.0)";
			// 
			// rpotenz
			// 
			this.rpotenz.Location = new System.Drawing.Point(368, 148);
			this.rpotenz.Name = "rpotenz";
			this.rpotenz.Size = new System.Drawing.Size(76, 20);
			this.rpotenz.TabIndex = 14;
			this.rpotenz.Text = "";
			// 
			// Label20
			// 
			this.Label20.Location = new System.Drawing.Point(336, 156);
			this.Label20.Name = "Label20";
			this.Label20.Size = new System.Drawing.Size(31, 23);
			this.Label20.TabIndex = 31;
			this.Label20.Text = "* z ^";
			// 
			// Label19
			// 
			this.Label19.Location = new System.Drawing.Point(256, 134);
			this.Label19.Name = "Label19";
			this.Label19.Size = new System.Drawing.Size(100, 17);
			this.Label19.TabIndex = 30;
			this.Label19.Text = "PodBerechnung";
			// 
			// rfaktor
			// 
			this.rfaktor.Location = new System.Drawing.Point(258, 156);
			this.rfaktor.Name = "rfaktor";
			this.rfaktor.Size = new System.Drawing.Size(76, 20);
			this.rfaktor.TabIndex = 13;
			this.rfaktor.Text = "";
			// 
			// GroupBox3
			// 
			this.GroupBox3.Controls.AddRange(new System.Windows.Forms.Control[] {
																					this.Label11,
																					this.Label10,
																					this.Label12,
																					this.Label15,
																					this.BadInfluenceWeight,
																					this.BadInfluence});
			this.GroupBox3.Location = new System.Drawing.Point(238, 0);
			this.GroupBox3.Name = "GroupBox3";
			this.GroupBox3.Size = new System.Drawing.Size(224, 112);
			this.GroupBox3.TabIndex = 18;
			this.GroupBox3.TabStop = false;
			// GroupBox3 holds only the two BadInfluence boxes and their hint labels.
			this.GroupBox3.Text = "Einfluss schlechter Teilratings";
			// 
			// Label11
			// 
			this.Label11.Location = new System.Drawing.Point(112, 79);
			this.Label11.Name = "Label11";
			this.Label11.Size = new System.Drawing.Size(47, 19);
			this.Label11.TabIndex = 24;
			// The hint is display text only; OnApply stores whatever number is typed, with no
			// range check.
			this.Label11.Text = "0 = aus";
			// 
			// Label10
			// 
			this.Label10.Location = new System.Drawing.Point(86, 38);
			this.Label10.Name = "Label10";
			this.Label10.Size = new System.Drawing.Size(76, 19);
			this.Label10.TabIndex = 23;
			// The hint states a range of 1 to 5 for the threshold, but OnApply checks no range and
			// accepts any double.
			this.Label10.Text = "(1-5), 5 = aus";
			// 
			// Label12
			// 
			this.Label12.Location = new System.Drawing.Point(10, 22);
			this.Label12.Name = "Label12";
			this.Label12.Size = new System.Drawing.Size(124, 18);
			this.Label12.TabIndex = 19;
			this.Label12.Text = "Grenze für \"schlecht\" ";
			// 
			// Label15
			// 
			this.Label15.Location = new System.Drawing.Point(9, 63);
			this.Label15.Name = "Label15";
			this.Label15.Size = new System.Drawing.Size(147, 16);
			this.Label15.TabIndex = 22;
			this.Label15.Text = "Höhergewichtung Überhang";
			// 
			// BadInfluenceWeight
			// 
			this.BadInfluenceWeight.Location = new System.Drawing.Point(160, 61);
			this.BadInfluenceWeight.Name = "BadInfluenceWeight";
			this.BadInfluenceWeight.Size = new System.Drawing.Size(54, 20);
			this.BadInfluenceWeight.TabIndex = 21;
			this.BadInfluenceWeight.Text = "";
			// 
			// BadInfluence
			// 
			this.BadInfluence.Location = new System.Drawing.Point(160, 18);
			this.BadInfluence.Name = "BadInfluence";
			this.BadInfluence.Size = new System.Drawing.Size(54, 20);
			this.BadInfluence.TabIndex = 17;
			this.BadInfluence.Text = "";
			// 
			// GesamtratingExpertPage
			// 
			this.AutoScroll = true;
			// Only the two group boxes and the four loose PoD-calculation controls are direct
			// children of the page; everything else is reached through a group box.
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																		  this.GroupBox3,
																		  this.GroupBox1,
																		  this.rpotenz,
																		  this.Label19,
																		  this.rfaktor,
																		  this.Label20});
			this.Name = "GesamtratingPage";
			this.Size = new System.Drawing.Size(466, 274);
			this.GroupBox1.ResumeLayout(false);
			this.GroupBox3.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion	

		/// <summary>
		/// The bOK argument from the host is not read, so OK and Apply run the same write path.
		/// </summary>
		public void OnApply(bool bOK)
		{
			// If the page was never shown, no handle exists and Load never filled the boxes;
			// parsing their empty text would throw a FormatException, so this check skips the
			// write and leaves the stored options as they are.
			if (this.IsHandleCreated)
			{
                    // The cast to the concrete RisikoOptions class is needed because the setters
                    // are used through it; as returns null for any other IRisikoOptions
                    // implementation.
                    RisikoOptions options1 = SimOptions.RisikoOptions() as RisikoOptions;
				options1.ShowPoD = ShowPoD.Checked;
				// Double.Parse throws on empty or non-numeric text; options written before the
				// failing box keep their new values and the later ones keep their old values,
				// because the writes run one by one in this order.
				options1.Beta = Double.Parse(Beta.Text);
				options1.PoDRelevanz5 = Double.Parse(PoD5.Text);
				options1.PoDRelevanz4 = Double.Parse(Pod4.Text);
				options1.PoDRelevanz3 = Double.Parse(Pod3.Text);
				options1.epsilon = Double.Parse(Epsilon.Text);
				options1.BadInfluence = Double.Parse(BadInfluence.Text);
				options1.BadInfluenceWeight = Double.Parse(BadInfluenceWeight.Text);
				options1.p1 = Double.Parse(p1.Text);
				options1.p2 = Double.Parse(p2.Text);
				options1.ekqmean= Double.Parse(EKQmean.Text);
				options1.podmax= Double.Parse(PodMax.Text);
				options1.rfaktor = Double.Parse(rfaktor.Text);
				options1.rpotenz = Double.Parse(rpotenz.Text);
				// The flag is written only when the check box differs from the stored value, so an
				// unchanged method setting is never reassigned.
				if (options1.methode2003!= Rating2003.Checked)
					options1.methode2003= Rating2003.Checked;
			}
		}

		#region ICultureChanged
		/// <summary>
		/// Runs when the culture changes, through the registration made in the constructor.
		/// </summary>
		void Evdavik.ICultureChanged.OnCultureChanged()
		{
			// The translator comes from the central services for the central instance; the
			// "Page.POD" key below is the only entry this page looks up.
			Evdavik.ILocalizeString lc =Evdavik.Services._CentralServices.Translator(Evdavik.Central.Instance);
			this.ShowPoD.Text= lc["Page.POD"];
			// The page title is fixed and not translated, and the other labels keep the German
			// text set in InitializeComponent.
			Text = "Gesamtrating";
		}

		#endregion

	}
}
