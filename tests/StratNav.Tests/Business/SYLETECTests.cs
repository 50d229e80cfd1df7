/*
 * Checks that the value-chain form node shows a document's chain and writes edits back. The test
 * stores a two-stage chain in a new document and calls ToForm to fill the node's HeadedTable
 * matrix. It reads the sum cell, changes a staff cell and calls FromForm to push the edit into the
 * document. The constructor runs NavBase.Program's static constructor first, so program-wide
 * static setup is done before any node is built.
 */
using System.Linq;
using Evdavik.Documents;
using Evdavik.Elements.Table;
using SYLETEC.forms;
using teldarel.data;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>021 SYLETEC: value-chain input with staff and costs per activity.</summary>
	public class SYLETECTests
	{
		public SYLETECTests() => System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(NavBase.Program).TypeHandle);

		[Fact]
		public void ValueChainNodeSumsCostsAndWritesEditsBack()
		{
			var t = new DocTemplate();
			t.RegisterExtension(new norlebex.Unternehmen.AllgExtension());
			t.RegisterExtension(new norlebex.WK.WKExtension());
			var doc = new XMLBasedDocument(t);
			var chain = new Wertschoepfungskette();
			chain.Add(new Wertschoepfungsstufe("Einkauf", 3, 2) { Kosten = 100 });
			chain.Add(new Wertschoepfungsstufe("Vertrieb", 2, 4) { Kosten = 250 });
			doc[UP.Wertschoepfungskette.Name] = chain;

			var node = new WKette1Node { Document = doc };
			node.ToForm();
			var matrix = node.control().Controls.OfType<HeadedTable>().Single().matrix;
			// The two stages cost 100 and 250, so the sum row (row 2, after activity rows 0 and 1)
			// holds 350 in column 7.
			Assert.Equal(350f, matrix[2, 7].Value);      // sum row
			matrix[0, 6].Value = 5f;                      // staff of the first activity
			node.FromForm();
			// Matrix row 0 maps to chain entry 0, so the value 5 written in column 6 comes back as
			// the first stage's MitarbeiterZahl.
			Assert.Equal(5f, doc.Get(UP.Wertschoepfungskette)[0].MitarbeiterZahl);
		}
	}
}
