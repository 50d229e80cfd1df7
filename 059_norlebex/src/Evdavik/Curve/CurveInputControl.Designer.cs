namespace Evdavik.Curve
{
	partial class CurveInputControl
	{
		private System.ComponentModel.IContainer components = null;

		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			Curve curve1 = new Curve();
			this.boxBezierMax = new System.Windows.Forms.TextBox();
			this.boxAmplitude = new System.Windows.Forms.TextBox();
			this.boxEpsilonMax = new System.Windows.Forms.TextBox();
			this.label1 = new System.Windows.Forms.Label();
			this.label2 = new System.Windows.Forms.Label();
			this.label3 = new System.Windows.Forms.Label();
			this.label4 = new System.Windows.Forms.Label();
			this.label5 = new System.Windows.Forms.Label();
			this.label6 = new System.Windows.Forms.Label();
			this.bindingSource1 = new System.Windows.Forms.BindingSource(this.components);
			this.aggregateControl1 = new CurveControl();
			this.sinusControl1 = new SinusControl();
			this.bezierControl1 = new BezierControl();
			this.epsilonControl1 = new EpsilonControl();
			((System.ComponentModel.ISupportInitialize)(this.bindingSource1)).BeginInit();
			this.SuspendLayout();
			// 
			// boxBezierMax
			// 
			this.boxBezierMax.DataBindings.Add(new System.Windows.Forms.Binding("Text", this.bindingSource1, "BezierMax", true));
			this.boxBezierMax.Location = new System.Drawing.Point(6, 9);
			this.boxBezierMax.Name = "boxBezierMax";
			this.boxBezierMax.Size = new System.Drawing.Size(86, 20);
			this.boxBezierMax.TabIndex = 13;
			this.boxBezierMax.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// boxAmplitude
			// 
			this.boxAmplitude.DataBindings.Add(new System.Windows.Forms.Binding("Text", this.bindingSource1, "Amplitude", true));
			this.boxAmplitude.Location = new System.Drawing.Point(6, 190);
			this.boxAmplitude.Name = "boxAmplitude";
			this.boxAmplitude.Size = new System.Drawing.Size(86, 20);
			this.boxAmplitude.TabIndex = 12;
			this.boxAmplitude.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// boxEpsilonMax
			// 
			this.boxEpsilonMax.DataBindings.Add(new System.Windows.Forms.Binding("Text", this.bindingSource1, "EpsilonMax", true));
			this.boxEpsilonMax.Location = new System.Drawing.Point(7, 323);
			this.boxEpsilonMax.Name = "boxEpsilonMax";
			this.boxEpsilonMax.Size = new System.Drawing.Size(86, 20);
			this.boxEpsilonMax.TabIndex = 11;
			this.boxEpsilonMax.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// label1
			// 
			this.label1.AutoSize = true;
			this.label1.Location = new System.Drawing.Point(8, 171);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(53, 13);
			this.label1.TabIndex = 14;
			this.label1.Text = "Amplitude";
			// 
			// label2
			// 
			this.label2.AutoSize = true;
			this.label2.Location = new System.Drawing.Point(7, 306);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(74, 13);
			this.label2.TabIndex = 15;
			this.label2.Text = "Maximum 95%";
			// 
			// label3
			// 
			this.label3.AutoSize = true;
			this.label3.Location = new System.Drawing.Point(8, 32);
			this.label3.Name = "label3";
			this.label3.Size = new System.Drawing.Size(51, 13);
			this.label3.TabIndex = 16;
			this.label3.Text = "Maximum";
			// 
			// label4
			// 
			this.label4.AutoSize = true;
			this.label4.ForeColor = System.Drawing.Color.Gray;
			this.label4.Location = new System.Drawing.Point(184, 171);
			this.label4.Name = "label4";
			this.label4.Size = new System.Drawing.Size(66, 13);
			this.label4.TabIndex = 17;
			this.label4.Text = "Schwingung";
			// 
			// label5
			// 
			this.label5.AutoSize = true;
			this.label5.ForeColor = System.Drawing.Color.Gray;
			this.label5.Location = new System.Drawing.Point(198, 9);
			this.label5.Name = "label5";
			this.label5.Size = new System.Drawing.Size(35, 13);
			this.label5.TabIndex = 18;
			this.label5.Text = "Trend";
			// 
			// label6
			// 
			this.label6.AutoSize = true;
			this.label6.ForeColor = System.Drawing.Color.Gray;
			this.label6.Location = new System.Drawing.Point(184, 326);
			this.label6.Name = "label6";
			this.label6.Size = new System.Drawing.Size(70, 13);
			this.label6.TabIndex = 19;
			this.label6.Text = "Schwankung";
			// 
			// bindingSource1
			// 
			this.bindingSource1.DataSource = typeof(Curve);
			// 
			// aggregateControl1
			// 
			this.aggregateControl1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
			| System.Windows.Forms.AnchorStyles.Left)));
			curve1.Amplitude = 0F;
			curve1.BezierMax = 0F;
			curve1.Cycle = 0F;
			curve1.EpsilonMax = 0F;
			curve1.NormSigma = 0F;
			curve1.Phase = 0F;
			curve1.Sigma = 0F;
			curve1.SigmaGrowth = 0F;
			this.aggregateControl1.Curve = curve1;
			this.aggregateControl1.Location = new System.Drawing.Point(402, 8);
			this.aggregateControl1.Name = "aggregateControl1";
			this.aggregateControl1.Size = new System.Drawing.Size(514, 496);
			this.aggregateControl1.TabIndex = 10;
			// 
			// sinusControl1
			// 
			this.sinusControl1.Amplitude = 30F;
			this.sinusControl1.Cycle = 2F;
			this.sinusControl1.Location = new System.Drawing.Point(98, 170);
			this.sinusControl1.Name = "sinusControl1";
			this.sinusControl1.Phase = 0F;
			this.sinusControl1.Size = new System.Drawing.Size(255, 119);
			this.sinusControl1.TabIndex = 9;
			// 
			// bezierControl1
			// 
			this.bezierControl1.Location = new System.Drawing.Point(98, 8);
			this.bezierControl1.Name = "bezierControl1";
			this.bezierControl1.Size = new System.Drawing.Size(255, 150);
			this.bezierControl1.TabIndex = 8;
			// 
			// epsilonControl1
			// 
			this.epsilonControl1.Growth = 0F;
			this.epsilonControl1.Location = new System.Drawing.Point(98, 295);
			this.epsilonControl1.Name = "epsilonControl1";
			this.epsilonControl1.Sigma = 10F;
			this.epsilonControl1.Size = new System.Drawing.Size(255, 209);
			this.epsilonControl1.TabIndex = 7;
			// 
			// CurveInputControl
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.label6);
			this.Controls.Add(this.label5);
			this.Controls.Add(this.label4);
			this.Controls.Add(this.label3);
			this.Controls.Add(this.label2);
			this.Controls.Add(this.label1);
			this.Controls.Add(this.boxBezierMax);
			this.Controls.Add(this.boxAmplitude);
			this.Controls.Add(this.boxEpsilonMax);
			this.Controls.Add(this.aggregateControl1);
			this.Controls.Add(this.sinusControl1);
			this.Controls.Add(this.bezierControl1);
			this.Controls.Add(this.epsilonControl1);
			this.Name = "CurveInputControl";
			this.Size = new System.Drawing.Size(929, 520);
			((System.ComponentModel.ISupportInitialize)(this.bindingSource1)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();
		}

		private System.Windows.Forms.TextBox boxBezierMax;
		private System.Windows.Forms.TextBox boxAmplitude;
		private System.Windows.Forms.TextBox boxEpsilonMax;
		private CurveControl aggregateControl1;
		private SinusControl sinusControl1;
		private BezierControl bezierControl1;
		private EpsilonControl epsilonControl1;
		private System.Windows.Forms.BindingSource bindingSource1;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.Label label4;
		private System.Windows.Forms.Label label5;
		private System.Windows.Forms.Label label6;
	}
}
