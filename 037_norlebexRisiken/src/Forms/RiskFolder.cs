/*
 * Serializable node of the risk folder tree, holding risk IDs as strings plus subfolders.
 * AddRisiko, RemoveRisiko, AddFolder, RemoveFolder and the label setter raise Inserted, Removed or
 * Renamed. The Risiken and Folder array setters, used for serialization, replace the lists without
 * raising any event.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Serialization;

namespace norlebex.Risiken.Forms
{
	public class RiskFolder
	{
		[XmlAttribute]
		public int id;

		protected string m_label;

		private List<string> m_risiken;
		private List<RiskFolder> m_folder;

		public string label
		{
			get { return m_label; }
			// Renamed fires on every assignment, even when the label does not change.
			set { m_label = value; if (Renamed != null) Renamed(this); }
		}

		public delegate void InsertedHandler(RiskFolder sender, object item);
		public delegate void RemovedHandler(RiskFolder sender, object item);
		public delegate void RenamedHandler(RiskFolder sender);
		public event RenamedHandler Renamed;
		public event InsertedHandler Inserted;
		public event RemovedHandler Removed;

		public RiskFolder()
		{
			m_risiken = new List<string>();
			m_folder = new List<RiskFolder>();
		}

		public string[] Risiken
		{
			// Returns a new array, so changing it does not change the folder.
			get { return m_risiken.ToArray(); }
			set
			{
				m_risiken.Clear();
				if (value != null)
					m_risiken.AddRange(value);
			}
		}

		/// <summary>
		/// Derived and therefore not serialized: own IDs first, then each subfolder's, recursively.
		/// For own risks a, b and one subfolder holding c, it yields a, b, c.
		/// </summary>
		[XmlIgnore]
		public string[] AlleRisiken
		{
			get
			{
				List<string> all = new List<string>(m_risiken);
				foreach(RiskFolder t in m_folder)
				{
					all.AddRange(t.AlleRisiken);
				}
				return all.ToArray();
			}
		}

		public void AddRisiko(string id)
		{
			AddRisiko(m_risiken.Count, id);
		}
		/// <summary>
		/// idx must lie between 0 and Count, or List.Insert throws. Duplicate IDs are not rejected.
		/// </summary>
		public void AddRisiko(int idx, string id)
		{
			m_risiken.Insert(idx, id);
			if (Inserted != null) Inserted(this, id);
		}

		/// <summary>
		/// Removes only the first occurrence. If the ID is absent, it returns false and raises
		/// nothing.
		/// </summary>
		public bool RemoveRisiko(string id)
		{
			if (m_risiken.Contains(id))
			{
				m_risiken.Remove(id);
				if (Removed != null) Removed(this, id);
				return true;
			}
			return false;
		}

		public RiskFolder[] Folder
		{
			get { return m_folder.ToArray(); }
			set
			{
				m_folder.Clear();
				if (value != null)
					m_folder.AddRange(value);
			}
		}

		public void AddFolder(RiskFolder f)
		{
			AddFolder(m_folder.Count, f);
		}
		public void AddFolder(int idx, RiskFolder f)
		{
			m_folder.Insert(idx, f);
			if (Inserted != null) Inserted(this, f);
		}

		/// <summary>
		/// Folders are compared by reference, since RiskFolder does not override Equals.
		/// </summary>
		public bool RemoveFolder(RiskFolder f)
		{
			if(m_folder.Contains(f))
			{
				m_folder.Remove(f);
				if (Removed != null) Removed(this, f);
				return true;
			}
			return false;
		}

	}
}
