/*
 * Splits a set of selected graph objects into one master and the rest. It then computes layout
 * edits against them: aligning or resizing the others to the master, evening out, widening or
 * narrowing gaps along either axis, and moving or growing everything by an offset. No method here
 * assigns a property directly; each new Location or Size goes into the caller's CommandRecord as a
 * ValueCommand. Only NodeObj instances are affected, and other objects are skipped.
 */
using System.Collections.Generic;
using System.Drawing;
using System;
using Evdavik.Undo;

namespace Evdavik.Graph
{
public class GraphSelection
{
	/// <summary>
	/// Stays null when no object is master-selected, and every alignment and sizing method then
	/// records nothing.
	/// </summary>
	protected GraphObject m_master = null;
	/// <summary>
	/// All selected objects other than the master, in input order.
	/// </summary>
	protected List<GraphObject> m_slaves;
	
	/// <summary>
	/// Throws InvalidOperationException for any object not marked Selected and for a second master.
	/// An empty array yields an empty selection.
	/// </summary>
	public GraphSelection(GraphObject[] objects)
	{
		m_slaves = new List<GraphObject>();
		foreach (GraphObject o in objects)
		{
			if (! o.Selected) throw new InvalidOperationException("Selection of unselected objects");
			if (o.MasterSelected)
			{
				if (m_master != null)
					throw new InvalidOperationException("More than one Master Selection");
				m_master = o;
			}
			else m_slaves.Add(o);
		}
	}
	
	public GraphObject Master
	{
		get
		{
			return m_master;
		}
	}
	
	public GraphObject[] Slaves
	{
		get
		{
			// Returns a fresh array on each call, so callers cannot alter m_slaves through it.
			return m_slaves.ToArray();
		}
	}
	
	public bool IsMasterSlaveSelection
	{
		get
		{
			// True only with a master and at least one other object, which the alignment and
			// sizing methods need in order to record anything.
			return m_master != null && m_slaves.Count > 0;
		}
	}
	
	public bool IsEmpty
	{
		get
		{
			return m_master == null && m_slaves.Count == 0;
		}
	}
	
	// Align left

	public void AlignObjectsLeft(CommandRecord rec)
	{
		// The master keeps its place. Only slave nodes get a command, and non-node objects in
		// either role are skipped.
		NodeObj master = Master as NodeObj;
		if (master != null)
		{
			float masterX = master.Location.X;
			foreach (var o in Slaves)
			{
				if (o as NodeObj != null)
				{
					rec.AddCommand(new ValueCommand<PointF>(o, "Location",
										new PointF(masterX, (o as NodeObj).Location.Y)));
				}
			}
		}
	}
	
	// Align right
	
	public void AlignObjectsRight(CommandRecord rec)
	{
		NodeObj master = Master as NodeObj;
		if (master != null)
		{
			// Right edge of the master: with X 100 and width 50 it is 150, so a slave of width 30
			// gets X 120.
			float masterX = master.Location.X + master.Size.Width;
			foreach (var o in Slaves)
			{
				if (o as NodeObj != null)
				{
					rec.AddCommand(new ValueCommand<PointF>(o, "Location",
										new PointF(masterX - (o as NodeObj).Size.Width, (o as NodeObj).Location.Y)));
				}
			}
		}
	}
	
	// Align top

	public void AlignObjectsTop(CommandRecord rec)
	{
		NodeObj master = Master as NodeObj;
		if (master != null)
		{
			float masterY = master.Location.Y;
			foreach (var o in Slaves)
			{
				if (o as NodeObj != null)
				{
					rec.AddCommand(new ValueCommand<PointF>(o, "Location",
										new PointF((o as NodeObj).Location.X, masterY)));
				}
			}
		}
	}
	
	// Align bottom
	
	public void AlignObjectsBottom(CommandRecord rec)
	{
		NodeObj master = Master as NodeObj;
		if (master != null)
		{
			// Bottom edge of the master; each slave is placed so that its own bottom edge lines up
			// with it.
			float masterY = master.Location.Y + master.Size.Height;
			foreach (var o in Slaves)
			{
				if (o as NodeObj != null)
				{
					rec.AddCommand(new ValueCommand<PointF>(o, "Location",
										new PointF((o as NodeObj).Location.X, masterY - (o as NodeObj).Size.Height)));
				}
			}
		}
	}
	
	// DIN horizontal middle alignment

	public void AlignObjectsCenter(CommandRecord rec)
	{
		NodeObj master = Master as NodeObj;
		if (master != null)
		{
			// Horizontal centre of the master: with X 100 and width 50 it is 125, so a slave of
			// width 30 gets X 110.
			float masterX = master.Location.X + master.Size.Width / 2F;
			foreach (var o in Slaves)
			{
				if (o as NodeObj != null)
				{
					rec.AddCommand(new ValueCommand<PointF>(o, "Location",
										new PointF(masterX - (o as NodeObj).Size.Width / 2F,
															 (o as NodeObj).Location.Y)));
				}
			}
		}
	}
	
	// DIN vertical middle alignment
	
	public void AlignObjectsMiddle(CommandRecord rec)
	{
		NodeObj master = Master as NodeObj;
		if (master != null)
		{
			float masterY = master.Location.Y + master.Size.Height / 2F;
			foreach (var o in Slaves)
			{
				if (o as NodeObj != null)
				{
					rec.AddCommand(new ValueCommand<PointF>(o, "Location",
										new PointF((o as NodeObj).Location.X,
														 masterY - (o as NodeObj).Size.Height / 2F)));
				}
			}
		}
	}
	
	// Make the same height
	
	public void MakeSameHeight(CommandRecord rec)
	{
		// Each slave keeps its own width and takes only the master's height.
		NodeObj master = Master as NodeObj;
		if (master != null)
		{
			float masterH = master.Size.Height;
			foreach (var o in Slaves)
			{
				if (o as NodeObj != null)
				{
					rec.AddCommand(new ValueCommand<SizeF>(o, "Size",
									   new SizeF((o as NodeObj).Size.Width, masterH)));
				}
			}
		}
	}
	
	// Make the same width
	
	public void MakeSameWidth(CommandRecord rec)
	{
		NodeObj master = Master as NodeObj;
		if (master != null)
		{
			float masterW = master.Size.Width;
			foreach (var o in Slaves)
			{
				if (o as NodeObj != null)
				{
					rec.AddCommand(new ValueCommand<SizeF>(o, "Size",
									   new SizeF(masterW, (o as NodeObj).Size.Height)));
				}
			}
		}
	}
	
	// Make the same size
	
	public void MakeSameSize(CommandRecord rec)
	{
		var master = Master as NodeObj;
		if (master != null)
		{
			SizeF masterSize = master.Size;
			foreach (var o in Slaves)
			{
				if (o as NodeObj != null)
				{
					rec.AddCommand(new ValueCommand<SizeF>(o, "Size", masterSize));
				}
			}
		}
	}

	/// <summary>
	/// One node's extent along a single axis. The fields top and height hold the start and length
	/// on whichever axis HSpacing or VSpacing filled in, so the spacing methods share one algorithm
	/// for both directions.
	/// </summary>
	protected class Spacing : IComparable
	{
		public NodeObj obj;
		public float top;
		public float height;
		
		public float bottom
		{
			get
			{
				return top + height;
			}
		}
		
		/// <summary>
		/// Orders by start position only. The cast throws if the other object is not a Spacing, and
		/// nodes with equal starts have no guaranteed order under List.Sort.
		/// </summary>
		int IComparable.CompareTo(object r)
		{
			if (top < ((Spacing)r).top)
				return -1;
			else if (top > ((Spacing)r).top)
				return 1;
			else return 0;
		}

		public Spacing(NodeObj obj_)
		{
			obj = obj_;
		}
	}

	// Horizontal extents of the selected nodes, sorted by position
	
	protected List<Spacing> HSpacing()
	{
		List<Spacing> sspacing = new List<Spacing>();
		Spacing sp;
		// Unlike the alignment methods, this includes the master, so it is spaced like any other
		// node.
		if (Master is NodeObj)
		{
			sp = new Spacing(Master as NodeObj);
			sp.top = (Master as NodeObj).X;
			sp.height = (Master as NodeObj).W;
			sspacing.Add(sp);
		}
		foreach (var o in Slaves)
		{
			if (o as NodeObj != null)
			{
				sp = new Spacing(o as NodeObj);
				sp.top = (o as NodeObj).X;
                sp.height = (o as NodeObj).W;
				sspacing.Add(sp);
			}
		}
		// Sorting by start makes index i-1 the node just before index i along the axis.
		sspacing.Sort();
		return sspacing;
	}
	
	protected List<Spacing> VSpacing()
	{
		List<Spacing> sspacing = new List<Spacing>();
		Spacing sp;
		if (Master is NodeObj)
		{
			sp = new Spacing(Master as NodeObj);
			sp.top = (Master as NodeObj).Y;
			sp.height = (Master as NodeObj).H;
			sspacing.Add(sp);
		}
		foreach (var o in Slaves)
		{
			if (o as NodeObj != null)
			{
				sp = new Spacing(o as NodeObj);
				sp.top = (o as NodeObj).Y;
                sp.height = (o as NodeObj).H;
				sspacing.Add(sp);
			}
		}
		sspacing.Sort();
		return sspacing;
	}
	
	// Make the horizontal spacing the same

	public void MakeHSpacingEqual(CommandRecord rec, float defaultdistance)
	{
		List<Spacing> sspacing = HSpacing();
		// A single node passes this test, but the loops start at index 1, so nothing is recorded.
		if (sspacing.Count > 0)
		{
			float totalSpace = 0;
			int countSpace = 0;
			for (int i = 1; i < sspacing.Count; i++)
			{
				// Gap between neighbours; touching or overlapping pairs give zero or less and are
				// left out of the average.
				float musti = sspacing[i].top - sspacing[i - 1].bottom;
				if (musti > 0)
				{
					totalSpace += musti;
					countSpace++;
				}
			}
			float tgtdist;
			// Mean of the positive gaps, or defaultdistance when no pair has one. Example: starts
			// 0, 20 and 50, each with height 10, give gaps of 10 and 20, so the target is 15.
			if (countSpace > 0) tgtdist = (float)totalSpace / countSpace;
			else tgtdist = defaultdistance;
			for (int i = 1; i < sspacing.Count; i++)
			{
					// Writing back top makes the next iteration measure from this node's new end,
					// so the nodes chain. In the example the starts become 25 and then 50. Index 0
					// never moves.
					sspacing[i].top = sspacing[i - 1].bottom + tgtdist;
					rec.AddCommand(new ValueCommand<PointF>(sspacing[i].obj, "Location",
											new PointF(sspacing[i].top, sspacing[i].obj.Location.Y)));
			}
		}
	}
	
	// Increase horizontal spacing

	public void MakeHSpacingMore(CommandRecord rec, float defaultdistance)
	{
		List<Spacing> sspacing = HSpacing();
		if (sspacing.Count > 0)
		{
			for (int i = 1; i < sspacing.Count; i++)
			{
				// Node i shifts by i times defaultdistance, so every gap widens by defaultdistance
				// while the first node stays put.
				rec.AddCommand(new ValueCommand<PointF>(sspacing[i].obj, "Location",
												new PointF(sspacing[i].top + i * defaultdistance, sspacing[i].obj.Location.Y)));
			}
		}
	}
	
	// Decrease horizontal spacing

	public void MakeHSpacingLess(CommandRecord rec, float defaultdistance)
	{
		List<Spacing> sspacing = HSpacing();
		if (sspacing.Count > 0)
		{
			for (int i = 1; i < sspacing.Count; i++)
			{
				// Each gap shrinks by defaultdistance, but a node is not placed before the end of
				// its predecessor as measured before any move.
				rec.AddCommand(new ValueCommand<PointF>(sspacing[i].obj, "Location",
												new PointF(Math.Max(sspacing[i - 1].bottom, sspacing[i].top - i * defaultdistance), sspacing[i].obj.Location.Y)));
			}
		}
	}

	// Make the vertical spacing the same

	public void MakeVSpacingEqual(CommandRecord rec, float defaultdistance)
	{
		List<Spacing> sspacing = VSpacing();
		if (sspacing.Count > 0)
		{
			float totalSpace = 0;
			int countSpace = 0;
			for (int i = 1; i < sspacing.Count; i++)
			{
				float musti = sspacing[i].top - sspacing[i - 1].bottom;
				if (musti > 0)
				{
					totalSpace += musti;
					countSpace++;
				}
			}
			float tgtdist;
			if (countSpace > 0) tgtdist = (float)totalSpace / countSpace;
			else tgtdist = defaultdistance;
			for (int i = 1; i < sspacing.Count; i++)
			{
					// Same chaining as the horizontal case, on the Y axis with X kept.
					sspacing[i].top = sspacing[i - 1].bottom + tgtdist;
					rec.AddCommand(new ValueCommand<PointF>(sspacing[i].obj, "Location",
											new PointF(sspacing[i].obj.Location.X, sspacing[i].top)));
			}
		}
	}
	
	// Increase vertical spacing

	public void MakeVSpacingMore(CommandRecord rec, float defaultdistance)
	{
		List<Spacing> sspacing = VSpacing();
		if (sspacing.Count > 0)
		{
			for (int i = 1; i < sspacing.Count; i++)
			{
				rec.AddCommand(new ValueCommand<PointF>(sspacing[i].obj, "Location",
												new PointF(sspacing[i].obj.Location.X, sspacing[i].top + i * defaultdistance)));
			}
		}
	}
	
	// Decrease vertical spacing

	public void MakeVSpacingLess(CommandRecord rec, float defaultdistance)
	{
		List<Spacing> sspacing = VSpacing();
		if (sspacing.Count > 0)
		{
			for (int i = 1; i < sspacing.Count; i++)
			{
				// Mirrors MakeHSpacingLess on the Y axis: the shift is capped at the predecessor's
				// original bottom.
				rec.AddCommand(new ValueCommand<PointF>(sspacing[i].obj, "Location",
												new PointF(sspacing[i].obj.Location.X, Math.Max(sspacing[i - 1].bottom, sspacing[i].top - i * defaultdistance))));
			}
		}
	}
	
	// Move by an offset
	
	public void Move(SizeF offset, SizeF docSize, CommandRecord rec)
	{
		// Master and slaves get the same offset, so their relative positions are kept.
		if (m_master as NodeObj != null)
		{
			rec.AddCommand(new ValueCommand<PointF>(m_master, "Location",
										PointF.Add((m_master as NodeObj).Location, offset)));
		}
		foreach (var o in m_slaves)
		{
			if (o as NodeObj != null)
			{
				rec.AddCommand(new ValueCommand<PointF>(o, "Location",
										PointF.Add((o as NodeObj).Location, offset)));
			}
		}
	}
	
	// Only change the size

	public void Grow(SizeF growBy, SizeF docSize, CommandRecord rec)
	{
		if (m_master as NodeObj != null)
		{
			// SizeF.Add adds width and height separately, so a negative growBy shrinks each node.
			rec.AddCommand(new ValueCommand<SizeF>(m_master, "Size",
										SizeF.Add((m_master as NodeObj).Size, growBy)));
		}
		foreach (var o in m_slaves)
		{
			if (o as NodeObj != null)
			{
				rec.AddCommand(new ValueCommand<SizeF>(o, "Size",
										SizeF.Add((o as NodeObj).Size, growBy)));
			}
		}
	}
}
}
