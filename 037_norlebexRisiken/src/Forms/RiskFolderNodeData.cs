/*
 * Tracks which risk ids from an inventory have been placed in a folder tree: every id starts in
 * unassigned, and SetUsed moves an id into assigned.
 */
using System.Collections.Generic;
using teldarel.data;

namespace norlebex.Risiken.Forms {
	public class RiskFolderNodeData {
		public RiskRootFolder root { get; private set; }
		public RiskFolderNode rootnode { get; private set; }
		public Risikoinventar inventar { get; private set; }
		public HashSet<string> unassigned { get; private set; }
		public HashSet<string> assigned { get; private set; }

		public RiskFolderNodeData(RiskRootFolder root, RiskFolderNode rootnode, Risikoinventar inventar) {
			this.root = root;
			this.inventar = inventar;
			this.rootnode = rootnode;

			this.unassigned = new HashSet<string>();
			this.assigned = new HashSet<string>();

			foreach(var r in inventar.Risiken) {
				unassigned.Add(r.id);
			}
		}

		/// <summary>
		/// An id that is not in the inventory still ends up in assigned, and calling this again for
		/// the same id changes nothing.
		/// </summary>
		public void SetUsed(string id) {
			assigned.Add(id);
			unassigned.Remove(id);
		}
	}
}
