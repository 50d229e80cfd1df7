using Evdavik.Infrastructure.Attributes;
using Evdavik.Documents;
using Evdavik.Aggr;
using Evdavik.Elements.Table;
using teldarel.data;
using Evdavik.Services;
using System.Linq.Expressions;

namespace teldarel.KRahmen
{
	/// <summary> Member-Labels supported by this extension </summary>
	internal static class KS
    {

        /// <summary> Kreditrahmenparameter </summary>
        public static readonly DocMbr<Kreditrahmen> KreditrahmenParameter = "NORLEBEX.Kreditrahmen";

    }
}
