/*
 * Registers an extension: its document data member under a fixed key, a factory for a result
 * namer, and, on load, two extra quantile definitions in the shared quantile settings.
 */
using System.Windows.Forms;

using Evdavik;
using Evdavik.Aggr;
using Evdavik.Documents;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Services;
using Evdavik.Sim;

namespace norlebex.IZ
{
	[ExtensionAttribute("InternerZins",  "Interner und Baldwinzins")]
	public class IZExtension : Extension
	{
		/// <summary>
		/// The string key becomes the document member; IZNode reads its data through this same
		/// field.
		/// </summary>
		public static readonly DocMbr<IZData> Data = "NORLEBEX.IZ";

		public IZExtension()
		{
			m_DisplayName = "Interner und Baldwinzins";
			AddSpecification(Data.DefaultSpecification());

			Central.Instance.Get<ResultLabelRegistry>(ResultLabelRegistry.Key).Add(
				(doc, owner) => new IZNamer(),
				false);
		}

		public override void OnLoad()
		{
			base.OnLoad();
			QuantilManager manager = _CentralServices.Settings(Central.Instance).Get<QuantilManager>(QuantilManager.DefaultSettingsName);
			// Runs after base.OnLoad; IZ1 and IZ2 are added only when not already present.
			manager.Extras.AddIfNotExists(new QuantilDefinition("IZ1", false, false, false, false, false, false));
			manager.Extras.AddIfNotExists(new QuantilDefinition("IZ2", false, false, false, false, false, false));
		}
	}
}
