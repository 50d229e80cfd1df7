/*
 * Merge step that copies one member's data object from the other fragment into the target,
 * replacing the target's value; it reports no members it depends on.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;

namespace Evdavik.Documents
{
	[SuppressMessage("ReSharper", "ArrangeThisQualifier"), SuppressMessage("ReSharper", "UnusedVariable")]
	[DebuggerDisplay("DefaultOverwriteMerger {MergeID} {Label}")]
	public class DefaultOverwriteMerger : IDocumentMerge
	{
		readonly IDType<DocMbr> m_id;
		readonly string m_parent;
		readonly string m_label;

		public DefaultOverwriteMerger(IDType<DocMbr> id, string label, string parent = null)
		{
			// A key that is not valid is refused at construction with NotSupportedException.
			if (!id.IsValid) {  throw new NotSupportedException(); }
			m_id = id;
			// An empty parent string is stored as null, so "" and null both mean no parent.
			m_parent = parent == string.Empty ? null : parent;
			m_label = label;
		}

		#region IMergeItem Members

		public string MergeID
		{
			get { return m_id; }
		}

		public string ParentID
		{
			get { return m_parent; }
		}

		public IEnumerable<IDType<DocMbr>> DependingFrom()
		{
			yield break;
		}

		public string Label
		{
			get { return m_label; }
		}

		public void MergeFrom(MergeOptions options, IDocumentFragment target, IDocumentFragment other)
		{
			object srcmem = other[m_id];
			// The value is assigned as it is; options plays no part in this merge.
			target.Member[m_id].DataObject = srcmem;
		}
		#endregion
	}
}
