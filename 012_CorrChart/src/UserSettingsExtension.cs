using Evdavik.Documents;
using Evdavik.Infrastructure.Attributes;

namespace Evdavik.Aggr
{
	/// <summary>The document's view settings (member "Evdavik.US", Evdavik.Aggr.UserSettings).</summary>
	public static class _UserSettingsExtension
	{
		public static UserSettings UserSettings(this IDocument doc) => doc.Get<UserSettings>("Evdavik.US");
	}

	/// <summary>Registers the view settings member the 3D charts (and 089's views) read; created with each document.</summary>
	[Extension("UserSettings", "Ansichtseinstellungen")]
	public class UserSettingsExtension : Extension
	{
		public UserSettingsExtension()
		{
			AddSpecification(new MemberSpecification("Evdavik.US", typeof(UserSettings), "Ansichtseinstellungen") { AutoCreate = true });
			m_DisplayName = "Ansichtseinstellungen";
		}
	}
}
