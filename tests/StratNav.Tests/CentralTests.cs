using System;
using Evdavik;
using Evdavik.Intern;
using Xunit;

namespace StratNav.Tests
{
	public class CentralTests
	{
		class Service { public int Number; }

		[Fact]
		public void Get_CreatesRegisteredServiceOnceOnFirstRequest()
		{
			var key = new CentralKey<Service>("CentralTests.Lazy");
			int calls = 0;
			Central.Instance.SetInformation(new StandaloneServiceInformation<Service>(key, () => new Service { Number = ++calls }));

			Assert.False(Central.Instance.Created(key));
			var first = Central.Instance.Get(key);
			Assert.Same(first, Central.Instance.Get(key));
			Assert.Equal(1, first.Number);
			Assert.Equal(1, calls);
		}

		[Fact]
		public void Get_CircularCreatorYieldsNullAndMayBeRetried()
		{
			var key = new CentralKey<Service>("CentralTests.Circular");
			Exception inner = null;
			Central.Instance.SetInformation(new StandaloneServiceInformation<Service>(key, () =>
			{
				try { Central.Instance.Get(key); }
				catch (InvalidOperationException ex) { inner = ex; throw; }
				return new Service();
			}));

			Assert.Null(Central.Instance.Get(key));
			Assert.Contains("Circular dependency", inner.Message);

			Central.Instance.SetInformation(new StandaloneServiceInformation<Service>(key, () => new Service()));
			Assert.NotNull(Central.Instance.Get(key));
		}

		[Fact]
		public void IDType_InternsNamesIgnoringCase()
		{
			IDType<CentralTests> first = "Alpha.Beta";
			IDType<CentralTests> second = "ALPHA.beta";

			Assert.Equal(first, second);
			Assert.Equal("Alpha.Beta", second.Name);
			Assert.True(IDType<CentralTests>.GetIfExists("gamma").IsEmpty);
		}
	}
}
