/*
 * Turns a VersicherungSoll value into display text through one StringTableItem key per case. Any
 * value not listed gives an empty string.
 */
using Evdavik.Infrastructure.Attributes;
// using Evdavik.Infrastructure.Interfaces.Global;
using teldarel.data;
// using Evdavik.Element;
using Evdavik.GlobalRes;
using Evdavik.Aggr;

namespace norlebex.Risiken
{
    public static class VersicherungSollExtensions
    {

        public static string DisplayText(this VersicherungSoll value)
        {
            switch (value)
            {
                case teldarel.data.VersicherungSoll.selbsttragen:
                    return new StringTableItem("Massnahme.VersicherungSoll.selbsttragen").ToString();
                case teldarel.data.VersicherungSoll.versichern:
                    return new StringTableItem("Massnahme.VersicherungSoll.versichern").ToString();
                case teldarel.data.VersicherungSoll.versichernundselbsttragen:
                    return new StringTableItem("Massnahme.VersicherungSoll.versichernUndselbsttragen").ToString();
                // leer is shown only when MaßnahmeIstZustandTextZeigen is on, the same option that
                // governs the VersicherungIst texts.
                case teldarel.data.VersicherungSoll.leer:
                    if (SimOptions.RisikoOptions().MaßnahmeIstZustandTextZeigen)
                        return new StringTableItem("Massnahme.VersicherungSoll.Leer").ToString();
                    else
                        return string.Empty;                    default:
                    return string.Empty;

            }
        }
    }
}
