/*
 * Turns a VersicherungIst value into display text by looking up one fixed StringTableItem key per
 * case. The leer case gives text only when the risk option MaßnahmeIstZustandTextZeigen is on. Any
 * value not listed gives an empty string.
 */
using Evdavik.Infrastructure.Attributes;
// using Evdavik.Infrastructure.Interfaces.Global;
using teldarel.data;
// using Evdavik.Element;
using Evdavik.Aggr;
using Evdavik.GlobalRes;

namespace norlebex.Risiken
{
    public static class VersicherungIstExtensions
    {
        public static string DisplayText(this VersicherungIst value)
        {
            switch (value)
            {
                case teldarel.data.VersicherungIst.vorhanden:
                    return new StringTableItem("Massnahme.VersicherungIst.Vorhanden").ToString();
                case teldarel.data.VersicherungIst.InPlanung:
                    return new StringTableItem("Massnahme.VersicherungIst.InPlanung").ToString();
                case teldarel.data.VersicherungIst.InEinführung:
                    return new StringTableItem("Massnahme.VersicherungIst.InEinführung").ToString();
                case teldarel.data.VersicherungIst.nichtVersichert:
                    return new StringTableItem("Massnahme.VersicherungIst.NichtVersichert").ToString();
                // An empty status stays blank unless the option asks for it to be shown.
                case teldarel.data.VersicherungIst.leer:
                    if (SimOptions.RisikoOptions().MaßnahmeIstZustandTextZeigen)
                        return new StringTableItem("Massnahme.VersicherungIst.Leer").ToString();
                    else
                        return string.Empty;                    
                default:
                    return string.Empty;
            }
        }
    }
}
