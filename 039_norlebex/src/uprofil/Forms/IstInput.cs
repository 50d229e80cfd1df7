/*
 * An input form whose Addline turns each configured line into a control. A line becomes a
 * separator, a label-only control with its input and currency parts hidden, a yes/no control for
 * bool members, an editable number input for writeable members, or a read-only sum control
 * otherwise. The first constructor fixes the form name to "Ist".
 */
using System;
using Evdavik;
using Evdavik.BaseCtrl;
using Evdavik.Aggr;
using Evdavik.Properties;

namespace norlebex.uprofil.Forms
{
	public class IstInput : Input
	{
		public IstInput(PropertyTemplate jt, string[] sections) : base(jt, "Ist", sections) { }
		public IstInput(PropertyTemplate jt, string formname, string[] sections) : base(jt, formname, sections) { }

		protected override void Addline(teldarel.data.JAConfig.InputLine il)
		{
			try
			{
				if (il.separator)
				{
					box.AddSeparator("");
					return;
				}

				IJAControl jAC;
				if (il.labelonly)
					jAC = new IstInputControl() { MinValue = il.MinValue, MaxValue = il.MaxValue, InputControl = { Visible = false }, CurrencyControl = { Visible = false } };
				else
				{
					// A line that is not label-only and has no member name is skipped silently.
					if (string.IsNullOrEmpty(il.membername))
						return;

					// A member unknown to the source template throws. Like any failure here, it is
					// caught below and reported to the console, and the line is left out while the
					// other lines are still built.
					PropertyValueTemplate template = m_jt.SourceTemplate.GetTemplate(il.membername) ?? throw new System.InvalidProgramException("missing member " + il.membername);
					if (template.DataType == typeof(bool))
						jAC = new IstBoolControl();
					else
					{
						jAC = template.Writeable
							? new IstInputControl() { allownegative = il.allownegative, numberstyle = template.NumberStyleFormat(), MinValue = il.MinValue, MaxValue = il.MaxValue }
							: (IJAControl)new IstSummeControl() { numberstyle = template.NumberStyleFormat() };
					}
				}
				jAC.Label = GetLabel(il);
				jAC.ToControl().Enabled = !il.disabled;
				if (il.bold) jAC.ToControl().Font = new System.Drawing.Font(jAC.ToControl().Font, System.Drawing.FontStyle.Bold);
				if (!il.labelonly) jAC.JAMember = il.membername;
				jAC.ToControl().Name = string.IsNullOrEmpty(il.controlname) ? il.membername : il.controlname;
				box.AddLine((System.Windows.Forms.Control)jAC, jAC.ToControl().Height);
			}
			catch (System.Exception ex)
			{
				Evdavik.Services._CentralServices.Console(Central.Instance).Prompt($"Error creating line {il.membername} probably wrong inputform definition\r\n{ex.Message}", ConsoleCategory.Error);
			}
		}
	}
}
