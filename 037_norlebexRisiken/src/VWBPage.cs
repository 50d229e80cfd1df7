/*
 * A settings page that loads the document's insurance value settings into check boxes and a
 * checked list, and writes them back when the host form's Apply fires with OK. The constructor
 * reads the VWB flag set and the stored target positions, and it subscribes OnApply to the given
 * form's ApplyClicked event. OnApply rebuilds both values from the controls. Stored positions are
 * matched case-insensitively against the catalog list, and a stored position with no match there
 * is not written back on the next apply.
 */
using teldarel.data;
using Evdavik;
using Evdavik.Aggr;
using Evdavik.Basics;
using Evdavik.Documents;
using Evdavik.Services;

using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;


namespace norlebex.Risiken
{
	public class VWBPage : UserControl, ICultureChanged
	{
		protected IDocument m_unt;

		protected Versicherungen versicherungen;

		/// <summary>
		/// Items are kept in the same order as the list box entries, so an index into this array is
		/// also a list box index.
		/// </summary>
		private readonly ZItem[] items;

		private System.ComponentModel.IContainer components;
		internal System.Windows.Forms.GroupBox GroupBox4;
		private System.Windows.Forms.CheckBox boxStandard;
		private System.Windows.Forms.CheckBox box3;
		private System.Windows.Forms.CheckBox box2;
		private System.Windows.Forms.CheckBox box1;
		private System.Windows.Forms.Label label1;
		private CheckedListBox boxZielposition;

		public VWBPage(IFormOptions form, IDocument unt)
		{
			InitializeComponent();

			this.m_unt = unt;
			form.ApplyClicked += new ApplyClickedHandler(OnApply);

			ResourceCulture.Handle(this);

			versicherungen = unt.Versicherungen();

			// boxStandard is disabled in the designer, so it only mirrors the stored flag and
			// passes it back unchanged in OnApply.
			boxStandard.Checked = versicherungen.VWB.HasFlag(VWBStyle.Standard);
			box1.Checked = versicherungen.VWB.HasFlag(VWBStyle.VWB1);
			box2.Checked = versicherungen.VWB.HasFlag(VWBStyle.VWB2);
			box3.Checked = versicherungen.VWB.HasFlag(VWBStyle.VWB3);

			boxZielposition.DisplayMember = "Label";
			boxZielposition.ValueMember = "Value";
			this.items = norlebex.Risiken.Versicherung.Zielpositionen.All.Select(x => new ZItem { Label = CulturePositionLabel.GetLabel(x.Position), Value = x.Position }).ToArray();
			this.boxZielposition.Items.AddRange(items.Cast<object>().ToArray());
			if (versicherungen.Zielpositionen != null)
				foreach (var z in versicherungen.Zielpositionen)
				{
					// A value with no catalog match gives -1 and is skipped.
					var index = Array.FindIndex(items, x => string.Equals(x.Value, z, StringComparison.OrdinalIgnoreCase));
					if (index < 0) continue;
					boxZielposition.SetItemChecked(index, true);
				}
		}

		public void OnCultureChanged()
		{
			Text = "Versicherungswertbeitrag";
		}

		public void OnApply(bool bOK)
		{
			if(!bOK) return;
			// Starting from None means each unchecked box clears its flag. For example, Standard
			// and box2 checked give Standard|VWB2, which replaces the whole stored value.
			VWBStyle f = VWBStyle.None;

			if (boxStandard.Checked)
				f |= VWBStyle.Standard;

			if (box1.Checked)
				f |= VWBStyle.VWB1;

			if (box2.Checked)
				f |= VWBStyle.VWB2;

			if (box3.Checked)
				f |= VWBStyle.VWB3;

			versicherungen.VWB = f;
			// The values come out in list order with the catalog's spelling, not the stored
			// spelling.
			versicherungen.Zielpositionen = boxZielposition.CheckedItems.Cast<ZItem>().Select(x => x.Value).ToArray();
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
				components.Dispose();
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			this.GroupBox4 = new System.Windows.Forms.GroupBox();
			this.label1 = new System.Windows.Forms.Label();
			this.boxZielposition = new CheckedListBox();
			this.boxStandard = new System.Windows.Forms.CheckBox();
			this.box3 = new System.Windows.Forms.CheckBox();
			this.box2 = new System.Windows.Forms.CheckBox();
			this.box1 = new System.Windows.Forms.CheckBox();
			this.GroupBox4.SuspendLayout();
			this.SuspendLayout();
			//
			// GroupBox4
			//
			this.GroupBox4.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			this.GroupBox4.Controls.Add(this.label1);
			this.GroupBox4.Controls.Add(this.boxZielposition);
			this.GroupBox4.Controls.Add(this.boxStandard);
			this.GroupBox4.Controls.Add(this.box3);
			this.GroupBox4.Controls.Add(this.box2);
			this.GroupBox4.Controls.Add(this.box1);
			this.GroupBox4.Location = new System.Drawing.Point(8, 8);
			this.GroupBox4.Name = "GroupBox4";
			this.GroupBox4.Size = new System.Drawing.Size(365, 224);
			this.GroupBox4.TabIndex = 2;
			this.GroupBox4.TabStop = false;
			//
			// label1
			//
			this.label1.AutoSize = true;
			this.label1.Location = new System.Drawing.Point(12, 114);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(72, 13);
			this.label1.TabIndex = 5;
			this.label1.Text = "Zielpositionen";
			//
			// boxZielposition
			//
			this.boxZielposition.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
			this.boxZielposition.CheckOnClick = true;
			this.boxZielposition.FormattingEnabled = true;
			this.boxZielposition.Location = new System.Drawing.Point(90, 113);
			this.boxZielposition.Name = "boxZielposition";
			this.boxZielposition.Size = new System.Drawing.Size(269, 94);
			this.boxZielposition.TabIndex = 4;
			//
			// boxStandard
			//
			this.boxStandard.AutoSize = true;
			this.boxStandard.Checked = true;
			this.boxStandard.CheckState = CheckState.Checked;
			this.boxStandard.Enabled = false;
			this.boxStandard.Location = new System.Drawing.Point(12, 21);
			this.boxStandard.Name = "boxStandard";
			this.boxStandard.Size = new System.Drawing.Size(186, 17);
			this.boxStandard.TabIndex = 3;
			this.boxStandard.Text = "Versicherungsbündel, lt. Definition";
			this.boxStandard.UseVisualStyleBackColor = true;
			//
			// box3
			//
			this.box3.AutoSize = true;
			this.box3.Location = new System.Drawing.Point(12, 90);
			this.box3.Name = "box3";
			this.box3.Size = new System.Drawing.Size(253, 17);
			this.box3.TabIndex = 2;
			this.box3.Text = "unversicherte Risiken, mit/ohne Versicherungen";
			this.box3.UseVisualStyleBackColor = true;
			//
			// box2
			//
			this.box2.AutoSize = true;
			this.box2.Location = new System.Drawing.Point(12, 67);
			this.box2.Name = "box2";
			this.box2.Size = new System.Drawing.Size(205, 17);
			this.box2.TabIndex = 1;
			this.box2.Text = "alle Risiken, mit/ohne Versicherungen";
			this.box2.UseVisualStyleBackColor = true;
			//
			// box1
			//
			this.box1.AutoSize = true;
			this.box1.Location = new System.Drawing.Point(12, 44);
			this.box1.Name = "box1";
			this.box1.Size = new System.Drawing.Size(241, 17);
			this.box1.TabIndex = 0;
			this.box1.Text = "versicherte Risiken, mit/ohne Versicherungen";
			this.box1.UseVisualStyleBackColor = true;
			//
			// VWBPage
			//
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = AutoScaleMode.Font;
			this.Controls.Add(this.GroupBox4);
			this.Name = "VWBPage";
			this.Size = new System.Drawing.Size(376, 236);
			this.GroupBox4.ResumeLayout(false);
			this.GroupBox4.PerformLayout();
			this.ResumeLayout(false);
		}

		/// <summary>
		/// The property names must stay Label and Value, because DisplayMember and ValueMember
		/// refer to them as strings.
		/// </summary>
		private class ZItem
		{
			public string Label {get;set;}
			public string Value { get; set; }
		}
	}
}
