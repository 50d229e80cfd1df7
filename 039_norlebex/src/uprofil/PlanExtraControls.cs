using System.Drawing;
using System.Windows.Forms;
using Evdavik.Formatting;
using Evdavik.TransferItems;

namespace norlebex.uprofil
{
	/// <summary>
	/// Plan line of a computed (not writeable) position: shows the value, never writes it back.
	/// </summary>
	public class PlanSummeControl : PlanInputControl, IJAControl
	{
		public PlanSummeControl()
		{
			InputControl.ReadOnly = true;
			ApplyButton.Visible = false;
		}

		/// <summary>The field showing the computed value.</summary>
		public TextBox Summe => InputControl;

		public new TransferItem CreateTransfer(object container)
		{
			if (JAMember == null) return null;
			if (numberstyle == numberstyle.percentage)
				return new TransferReadonlyPercent(InputControl, container, JAMember);
			return new TransferReadOnlyDouble(InputControl, container, JAMember);
		}
	}

	/// <summary>
	/// Plan line with a second member (JAMemberExtra) edited next to the main one, e.g. a tax
	/// rate next to the tax; the extra field is read-only when the member is not writeable.
	/// </summary>
	public class PlanSteuerControl : PlanInputControl, Evdavik.BaseCtrl.IFormAlign
	{
		public readonly Label LabelExtra = new Label { AutoSize = true };
		public readonly TextBox ExtraControl = new TextBox { Width = 70, TextAlign = HorizontalAlignment.Right };

		public PlanSteuerControl()
		{
			Width += 200;
			LabelExtra.Location = new Point(Width - 200, InputControl.Top + 3);
			ExtraControl.Location = new Point(Width - 75, InputControl.Top);
			Controls.Add(LabelExtra);
			Controls.Add(ExtraControl);
		}

		public string JAMemberExtra { get; set; }
		public numberstyle extranumberstyle { get; set; }

		public bool extrareadonly
		{
			get { return ExtraControl.ReadOnly; }
			set { ExtraControl.ReadOnly = value; }
		}

		/// <summary>The second member stands in a column of its own after the quote lines' (4), so the line's width keeps it in view.</summary>
		public new void GetFormAlign(Evdavik.BaseCtrl.FormAlignLayout pfl)
		{
			base.GetFormAlign(pfl);
			pfl[5].InnerMinimum(ExtraControl.Right - LabelExtra.Left);
		}

		public new void SetFormAlign(Evdavik.BaseCtrl.FormAlignLayout pfl)
		{
			var dif = pfl[5].InnerLeft - LabelExtra.Left;
			LabelExtra.Left += dif;
			ExtraControl.Left += dif;
			base.SetFormAlign(pfl);
		}

		public TransferItem CreateExtraTransfer(object container)
		{
			if (string.IsNullOrEmpty(JAMemberExtra)) return null;
			TransferDouble t = extranumberstyle == numberstyle.percentage
				? new TransferPercent(ExtraControl, container, JAMemberExtra, null, allownegative)
				: new TransferDouble(ExtraControl, container, JAMemberExtra, null, allownegative);
			t.ReadOnly = extrareadonly;
			return t;
		}
	}

	/// <summary>Plan line whose second member is a computed value shown beside the input.</summary>
	public class PlanExtraControl : PlanSteuerControl
	{
		public PlanExtraControl()
		{
			extrareadonly = true;
		}
	}
}
