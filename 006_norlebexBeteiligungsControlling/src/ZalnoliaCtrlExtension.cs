/*
 * Registers the holdings controlling extension and declares a document member under the key in
 * Data, holding a ZalnoliaCtrlData stored under the ZalnoliaCtrl name, with AutoCreate set.
 */
using Evdavik.Documents;
using teldarel;
using Evdavik.Infrastructure.Attributes;

namespace norlebex.BeteiligungsControlling
{
    [Extension("ZalnoliaCtrl", "Beteiligungscontrolling")]
    public class ZalnoliaCtrlExtension : Evdavik.Documents.Extension
    {
        public const string Data = "NORLEBEX.ZalnoliaCtrl";
        public ZalnoliaCtrlExtension() : base()
        {
            m_DisplayName = "BeteiligungControlling";
            AddSpecification(new MemberSpecification(Data, typeof(ZalnoliaCtrlData), "ZalnoliaCtrl") { AutoCreate = true });

        }
    }
}
