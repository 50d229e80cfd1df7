/*
 * Holds the root of the stored folder tree and the counter that hands out folder IDs. The
 * extension registers it as an auto-created document member under the key the root node reads.
 */
using Evdavik.Documents;
using Evdavik.Infrastructure.Attributes;

namespace norlebex.Risiken.Forms
{
	public class RiskRootFolder
	{
		public int NextID;
		public RiskFolder root = null;

		public RiskRootFolder()
		{
			root = new RiskFolder();
			NextID = 1;
		}
		public int GenerateID()
		{
			// Returns the current value, then advances the counter.
			return NextID++;
		}
	}

	[ExtensionAttribute("RFE", "Risiko-Folder")]
	public class RFolderExtension : Extension
	{
		public RFolderExtension()
		{
			AddSpecification(new MemberSpecification("NORLEBEX.RISKFOLDER", typeof(RiskRootFolder),"RiskRootFolder") { AutoCreate = true });
			m_DisplayName = "Risiko-Folder";
		}
	}
}
