using Evdavik.Properties;

namespace norlebex.FinanzNav.IKRating
{
	public partial class IKRatingFunction
	{
		/// <summary>The balance sheet rating (property "Finanzrating") as a complex property: a fresh copy of this function per template.</summary>
		public IComplexPropertySource CreateProperty(object custom)
		{
			return new Source(((InitializedExternalFunction)this).Clone());
		}

		sealed class Source : IComplexPropertySource
		{
			readonly InitializedExternalFunction m_fn;
			public Source(InitializedExternalFunction fn) { m_fn = fn; }
			public double GetValue(PropertyProvider p) { return m_fn.ExternalFunction(p); }
			public void Initialize(ProviderTemplate t) { m_fn.Initialize(t); }
		}
	}
}
