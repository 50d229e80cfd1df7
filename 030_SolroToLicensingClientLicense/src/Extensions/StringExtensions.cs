/*
 * Adds two string helpers: one hands license text to the deserialization callback held in
 * FlowEntryPoints, the other decodes Base64 into bytes and throws FormatException on malformed
 * input.
 */
using System;
using SolroTo.Licensing.Client.Contracts.Data;

namespace SolroTo.Licensing.Client.License.Extensions
{
	public static class StringExtensions
	{
		public static LicenseInformation DeserializeLicenseInformation(this string str)
		{
			return FlowEntryPoints.DeserializeLicenseInformationCallback(str);
		}

		public static byte[] GetBytes(this string str)
		{
			return Convert.FromBase64String(str);
		}
	}
}
