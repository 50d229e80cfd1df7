using System;

namespace Evdavik.Intern
{
	/// <summary>
	/// How Central creates the service of one key on first request.
	/// </summary>
	public class ServiceInformation
	{
		public IDType<Central> ID { get; }
		public Func<Central, object> Creator { get; }

		public ServiceInformation(IDType<Central> id, Func<Central, object> creator)
		{
			ID = id;
			Creator = creator;
		}
	}

	/// <summary>
	/// Service built without access to other services.
	/// </summary>
	public class StandaloneServiceInformation<T> : ServiceInformation where T : class
	{
		public StandaloneServiceInformation(Key<Central, T> key, Func<T> creator)
			: base(key.ID, central => creator()) { }
	}

	/// <summary>
	/// Service built from other services of the provider.
	/// </summary>
	public class DependentServiceInformation<T> : ServiceInformation where T : class
	{
		public DependentServiceInformation(Key<Central, T> key, Func<ICentralServiceProvider, T> creator)
			: base(key.ID, central => creator(central)) { }
	}
}
