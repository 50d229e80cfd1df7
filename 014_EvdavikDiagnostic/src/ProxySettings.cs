/*
 * Holds the proxy choice as public fields for XML serialization and turns it into an IWebProxy for
 * outgoing requests.
 */
namespace Evdavik.Diagnostic
{
	using System;
	using System.Net;
	using System.Xml.Serialization;

	/// <summary>
	/// Proxy for the internet functions, kept in the user setting "Proxy".
	/// </summary>
	[Serializable]
	public class ProxySettings
	{
		public enum Mode { System, Direct, Manual }

		public Mode ProxyMode = Mode.System;
		public string Address;
		public int Port = 8080;
		public string User;
		public string Domain;
		public bool DefaultCredentials = true;

		/// <summary>Password is not stored.</summary>
		[XmlIgnore]
		public string Password;

		[XmlIgnore]
		public IWebProxy WebProxy
		{
			get
			{
				switch (ProxyMode)
				{
					// Direct gives null, meaning no proxy object.
					case Mode.Direct: return null;
					case Mode.Manual:
						var p = new WebProxy(Address, Port);
						// With default credentials, User, Password and Domain are not used.
						if (DefaultCredentials) p.UseDefaultCredentials = true;
						else p.Credentials = new NetworkCredential(User, Password, Domain);
						return p;
					default:
						// System mode and any other value use the process-wide default proxy and
						// give it the logged-on user's credentials.
						var sys = WebRequest.DefaultWebProxy;
						if (sys != null) sys.Credentials = CredentialCache.DefaultCredentials;
						return sys;
				}
			}
		}
	}
}
