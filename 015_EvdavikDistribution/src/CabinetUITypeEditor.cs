using System;
using System.Drawing.Design;
using System.Windows.Forms.Design;
using System.Windows.Forms;
using System.Drawing;

namespace Evdavik.Distribution
{
	/// <summary>
	/// A Drawing.Design.UITypeEditor class to edit cabinets
	/// </summary>
	public class CabinetUITypeEditor : UITypeEditor
	{
		CabinetControl ec;

		/// <summary>
		/// constructs an empty UITypeEditor
		/// </summary>
		public CabinetUITypeEditor()
		{
		}
		/// <summary>
		/// EditValue
		/// </summary>
		/// <param name="context"></param>
		/// <param name="provider"></param>
		/// <param name="value"></param>
		/// <returns></returns>
		public override object EditValue(System.ComponentModel.ITypeDescriptorContext context, 
			IServiceProvider provider, object value)
		{
			// With no provider, or no editor service from it, the value comes back unchanged and
			// no drop-down appears.
			if ( provider != null )
			{
				IWindowsFormsEditorService edSvc = (IWindowsFormsEditorService)provider.GetService(
					typeof(IWindowsFormsEditorService));
				if (edSvc == null)
				{
					return value;
				}

				// One CabinetControl is created per editor instance and reused on later calls.
				if (ec == null)
				{
					ec = new CabinetControl();
				}
				// The number format cluster comes from the provider; it is passed as null if the
				// provider does not offer one.
				ec.SetCabinet((Cabinet)value, (teldarel.common.NumberFormatCluster)provider.GetService(typeof(teldarel.common.NumberFormatCluster)));


				edSvc.DropDownControl(ec);
			}
			// The same instance is returned, so edits change the cabinet in place.
			return value;
		}
		/// <summary>
		/// GetEditStyle
		/// </summary>
		/// <param name="context"></param>
		/// <returns></returns>
		public override UITypeEditorEditStyle GetEditStyle(System.ComponentModel.ITypeDescriptorContext context)
		{
			return UITypeEditorEditStyle.DropDown ;
		}

		/// <summary>
		/// painting the value is not supported
		/// </summary>
		/// <param name="context"></param>
		/// <returns>returns false</returns>
		public override bool GetPaintValueSupported(System.ComponentModel.ITypeDescriptorContext context)
		{
			// false, so hosts never call PaintValue even though it is implemented.
			return false ;
		}

		/// <summary>
		/// Comes from the documentation: Paiting the value indicator in the advices like Properties docking window.
		/// </summary>
		/// <param name="e"></param>
		public override void PaintValue(PaintValueEventArgs e)
		{
			CabinetDropableControl.DoPaint(e.Graphics, e.Bounds, (Cabinet)e.Value);
		}
	}
}
