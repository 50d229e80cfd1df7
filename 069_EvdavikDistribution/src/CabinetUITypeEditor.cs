using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing;
using System.Drawing.Design;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using Evdavik.Services;

namespace Evdavik.Distribution
{
	/// <summary>
	/// Provides the user interface for picking a cabinet
	/// </summary>
	public class CabinetUITypeEditor : UITypeEditor
	{
		/// <summary>
		/// One control is created on first use and reused for every later drop-down.
		/// </summary>
		CabinetControl ec;
		public CabinetUITypeEditor ()
			: base ()
		{
		}

		// draw the editor to the dropdown
		public override object EditValue (ITypeDescriptorContext context, IServiceProvider provider, object value)
		{
			// Without a provider or a drop-down service, the value comes back unchanged.
			if (provider != null) {
				IWindowsFormsEditorService edSvc = (IWindowsFormsEditorService)provider.GetService (typeof(IWindowsFormsEditorService));

				if (edSvc == null) {
					return value;
				}

				if (ec == null) {
					ec = new CabinetControl ();
				}

				// The value must be a Cabinet or null. The control edits it in place and the same
				// instance is returned.
				ec.SetCabinet ((Cabinet)value, (teldarel.common.INumberFormatCluster)provider.GetService (typeof(teldarel.common.INumberFormatCluster)) );

				edSvc.DropDownControl (ec);
			}
			return value;
		}

		/// <summary>
		/// The value is edited in a drop-down
		/// </summary>
		public override UITypeEditorEditStyle GetEditStyle (ITypeDescriptorContext context)
		{
			return UITypeEditorEditStyle.DropDown;
		}

		/// <summary>
		/// Paints the given object to the provided paint surface.
		/// </summary>
		public override void PaintValue (PaintValueEventArgs e)
		{
			CabinetDropableControl.DoPaint (e.Graphics, e.Bounds, (Cabinet)e.Value);
		}

		// Indicates whether the UITypeEditor provides a painted representation of an object's value for objects.
		public override bool GetPaintValueSupported (ITypeDescriptorContext context)
		{
			// Returning false means the property grid does not call PaintValue.
			return false;
		}
	}
}
