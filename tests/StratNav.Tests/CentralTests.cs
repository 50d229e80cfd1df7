/*
 * Tests the central service registry and the case-insensitive name interning of IDType.
 * Central.Instance is one object shared across the whole test run, so each test registers under
 * its own key name to stay independent of the others.
 */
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
			// The creator counts its calls, so the test can tell that a second Get returns the
			// cached instance instead of creating a new one.
			Central.Instance.SetInformation(new StandaloneServiceInformation<Service>(key, () => new Service { Number = ++calls }));

			Assert.False(Central.Instance.Created(key));
			var first = Central.Instance.Get(key);
			Assert.Same(first, Central.Instance.Get(key));
			Assert.Equal(1, first.Number);
			Assert.Equal(1, calls);
		}

		[Fact]
		public void Get_CircularCreatorThrowsAndMayBeRetried()
		{
			var key = new CentralKey<Service>("CentralTests.Circular");
			Central.Instance.SetInformation(new StandaloneServiceInformation<Service>(key, () =>
			{
				// The creator asks for its own key while it is being created, and Get detects this
				// and throws.
				Central.Instance.Get(key);
				return new Service();
			}));

			var ex = Assert.Throws<InvalidOperationException>(() => Central.Instance.Get(key));
			Assert.Contains("Circular dependency", ex.Message);

			// Registering a fresh creator under the same key after the failure works, so a failed
			// creation does not block later requests for that key.
			Central.Instance.SetInformation(new StandaloneServiceInformation<Service>(key, () => new Service()));
			Assert.NotNull(Central.Instance.Get(key));
		}

		[Fact]
		public void Get_FailingCreatorThrowsButUnregisteredServiceIsNull()
		{
			var key = new CentralKey<Service>("CentralTests.Failing");
			Central.Instance.SetInformation(new StandaloneServiceInformation<Service>(key, () => throw new InvalidOperationException("no service")));

			Assert.Equal("no service", Assert.Throws<InvalidOperationException>(() => Central.Instance.Get(key)).Message);
			// A key that was never registered gives null rather than throwing.
			Assert.Null(Central.Instance.Get(new CentralKey<IDisposable>("CentralTests.Unregistered")));
		}

		[Fact]
		public void IDType_InternsNamesIgnoringCase()
		{
			IDType<CentralTests> first = "Alpha.Beta";
			// Names compare ignoring case, and the first spelling registered stays as Name.
			IDType<CentralTests> second = "ALPHA.beta";

			Assert.Equal(first, second);
			Assert.Equal("Alpha.Beta", second.Name);
			// GetIfExists on a name never used gives the empty id.
			Assert.True(IDType<CentralTests>.GetIfExists("gamma").IsEmpty);
		}
	}
}
