namespace norlebex.StraPos.forms
{
/// <summary>
/// Strategie
/// </summary>
public class StrategieGruppe : Evdavik.BaseCtrl.BaseControl
{
	private System.ComponentModel.IContainer components;
	internal System.Windows.Forms.TextBox Comment;
	private System.Windows.Forms.Label LabelComment;
	internal DimensionPanel Panel1;

	protected override void Dispose(bool disposing)
	{
		if (disposing && components != null)
		{
			components.Dispose();
		}
		base.Dispose(disposing);
	}
	private readonly norlebex.StraPos.StrategieGruppe katalog;
	private readonly StrategieGroupInventar inventar;

	[System.Diagnostics.DebuggerStepThrough()]
	private void InitializeComponent()
	{
		this.Comment = new System.Windows.Forms.TextBox();
		this.LabelComment = new System.Windows.Forms.Label();
		this.Panel1 = new norlebex.StraPos.DimensionPanel();
		this.SuspendLayout();
		// 
		// Comment
		// 
		this.Comment.Anchor = (System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right);
		this.Comment.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(233)))), ((int)(((byte)(252)))), ((int)(((byte)(246)))));
		this.Comment.Location = new System.Drawing.Point(8, 160);
		this.Comment.Multiline = true;
		this.Comment.Name = "Comment";
		this.Comment.Size = new System.Drawing.Size(296, 120);
		this.Comment.TabIndex = 4;
		// 
		// LabelComment
		// 
		this.LabelComment.BackColor =  System.Drawing.Color.Transparent;
		this.LabelComment.Location = new System.Drawing.Point(8, 144);
		this.LabelComment.Name = "LabelComment";
		this.LabelComment.Size = new System.Drawing.Size(100, 16);
		this.LabelComment.TabIndex = 2;
		this.LabelComment.Text = "Kommentar";
		// 
		// Panel1
		// 
		this.Panel1.BackColor = System.Drawing.Color.Gainsboro;
		this.Panel1.CausesValidation = false;
		this.Panel1.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(25)))), ((int)(((byte)(64)))));
		this.Panel1.Location = new System.Drawing.Point(8, 0);
		this.Panel1.Name = "Panel1";
		this.Panel1.Size = new System.Drawing.Size(296, 128);
		this.Panel1.TabIndex = 3;
		// 
		// StrategieGruppe
		// 
		this.AutoScroll = true;
		this.BackColor = System.Drawing.Color.Gainsboro;
		this.CausesValidation = false;
		this.Controls.Add(this.Panel1);
		this.Controls.Add(this.LabelComment);
		this.Controls.Add(this.Comment);
		this.Name = "StrategieGruppe";
		this.Size = new System.Drawing.Size(312, 288);
		this.ResumeLayout(false);
		this.PerformLayout();

	}

	public StrategieGruppe(StrategieGroupInventar data, norlebex.StraPos.StrategieGruppe cat)
	{
		//This call is required by the Windows Form Designer.
		InitializeComponent();

		inventar = data;
		katalog = cat;
		InitPanel();
		
		DisableDemo(this);
		Comment.BackColor = Evdavik.BaseCtrl.BaseColors.LightestBackground;
		LabelComment.Text = Evdavik.Services._CentralServices.Translator(Evdavik.Central.Instance)["SPos.Kommentar"];
	}
	
	public void InitPanel()
	{
		Panel1.InitPanel(inventar, katalog, false, SIExtension.AddStrategieDimensionen);
		LabelComment.Top = Panel1.Bottom + 16;
		Comment.Height -= Panel1.Bottom + 32 - Comment.Top;
		Comment.Top = Panel1.Bottom + 32;
	}

}
}
