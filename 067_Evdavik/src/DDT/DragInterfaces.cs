using System.Drawing;
using System.Windows.Forms;

namespace DDT
{
	/// <summary>Payload of a drag operation (stored in the data object under "appnode" or the node's own format).</summary>
	public interface IDragData { }

	/// <summary>A tree node that can be dragged.</summary>
	public interface IDragSource
	{
		IDataObject CreateDragData();
		DragDropEffects GetAllowedEffects();
		/// <summary>Removes the dragged element from its old place after a move.</summary>
		void DeleteSource();
	}

	/// <summary>A node the tree view highlights while something is dragged over it.</summary>
	public interface IDragDropNode
	{
		Color DTBackColor { get; set; }
		Rectangle DTBounds { get; }
	}

	/// <summary>A node that accepts drops inside it or between its children.</summary>
	public interface IDropTarget
	{
		bool CanDrop(IDataObject data);
		IDragData FromDragData(IDataObject data);
		void DropInside(DropData drop);
		void ParentInsertChildBefore(DropData drop);
		void ParentInsertChildAfter(DropData drop);
	}

	/// <summary>A node whose parent takes drops before/after it.</summary>
	public interface IDropTargetSibling
	{
		bool HasDragDropParent();
		IDropTarget DragDropParent();
	}
}

namespace DDT
{
	using System;
	using System.Runtime.InteropServices;

	/// <summary>Win32 NMHDR: header of a WM_NOTIFY message.</summary>
	[StructLayout(LayoutKind.Sequential)]
	public struct NMHDR
	{
		public IntPtr hwndFrom;
		public IntPtr idFrom;
		public int code;
	}

	/// <summary>Win32 NMCUSTOMDRAW: the custom-draw notification of common controls.</summary>
	[StructLayout(LayoutKind.Sequential)]
	public struct NMCUSTOMDRAWINFO
	{
		public NMHDR hdr;
		public int dwdrawstage;
		public IntPtr hdc;
		public RECT rc;
		public IntPtr dwItemSpec;
		public int uItemState;
		public IntPtr lItemlParam;
	}

	[StructLayout(LayoutKind.Sequential)]
	public struct RECT
	{
		public int left, top, right, bottom;
	}
}
