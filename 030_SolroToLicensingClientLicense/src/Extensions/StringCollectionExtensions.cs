/*
 * Turns a sequence of license file names into activated licenses by passing each name to the
 * FlowEntryPoints deserializer, collecting the results eagerly in a list in input order.
 */
using System.Collections.Generic;
using SolroTo.Licensing.Client.Contracts.Data;

namespace SolroTo.Licensing.Client.License.Extensions
{
	internal static class StringCollectionExtensions
	{
		public static IEnumerable<ActivatedLicense> DeserializeAllActivatedLicenses(this IEnumerable<string> fileNames)
		{
			var activatedLicenses = new List<ActivatedLicense>();

			foreach(var fileName in fileNames)
			{
				activatedLicenses.Add(FlowEntryPoints.DeserializeActivatedLicense(fileName));
			}

			return activatedLicenses;
		}
	}
}
