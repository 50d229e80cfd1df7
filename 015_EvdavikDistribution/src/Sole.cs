using Evdavik.Intern;

namespace Evdavik.Distribution
{
	/// <summary>
	/// Central key of the distribution registry. The registry is built on first Get from the
	/// [Distribution] factories of the loaded modules. The common keys of Evdavik.Sole are repeated so
	/// that code in this namespace reaches them under the same names.
	/// </summary>
	public static class Sole
	{
		public static readonly CentralKey<IDistributions> Distributions = "Distributions";
		public static readonly CentralKey<IErrorHandler> ErrorHandler = Evdavik.Sole.ErrorHandler;
		public static readonly CentralKey<ILocalizeString> Translator = Evdavik.Sole.Translator;

		static Sole()
		{
			Central.Instance.SetInformation(new DependentServiceInformation<IDistributions>(Distributions, p => new Evdavik.Distribution.Distributions(p)));
		}
	}
}
