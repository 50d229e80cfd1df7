/*
 * Turns a VersicherungSollIstVergleich value into display text through one StringTableItem key per
 * case. Several keys differ from the member names: Decklungslücke reads the AkuteDeckungslücke
 * text, Überversicherung reads AkuteÜberversicherung and ZukünftigÜberdeckung reads
 * ZukünftigÜberversicherung. Unlike the VersicherungIst and VersicherungSoll texts, leer is shown
 * under the Sonst key without any option check. Only values not listed give an empty string.
 */
using Evdavik.Infrastructure.Attributes;
// using Evdavik.Infrastructure.Interfaces.Global;
using teldarel.data;
// using Evdavik.Element;
using Evdavik.Aggr;
using Evdavik.GlobalRes;

namespace norlebex.Risiken
{
    public static class VersicherungSollIstVergleichExtensions
    {
        public static string DisplayText(this VersicherungSollIstVergleich value)
        {
            switch (value)
            {
                case teldarel.data.VersicherungSollIstVergleich.Übereinstimmung:
                    return new StringTableItem("Massnahme.VersicherungSollIstVergl.Übereinstimmung").ToString();
                case teldarel.data.VersicherungSollIstVergleich.Decklungslücke:
                    return new StringTableItem("Massnahme.VersicherungSollIstVergl.AkuteDeckungslücke").ToString();
                case teldarel.data.VersicherungSollIstVergleich.Überversicherung:
                    return new StringTableItem("Massnahme.VersicherungSollIstVergl.AkuteÜberversicherung").ToString();
                case teldarel.data.VersicherungSollIstVergleich.ZukünftigÜberdeckung:
                    return new StringTableItem("Massnahme.VersicherungSollIstVergl.ZukünftigÜberversicherung").ToString();
                case teldarel.data.VersicherungSollIstVergleich.AktuelleDeckungslücke:
                    return new StringTableItem("Massnahme.VersicherungSollIstVergl.AktuelleDeckungslücke").ToString();
                case teldarel.data.VersicherungSollIstVergleich.RisikokostenPrüfen:
                    return new StringTableItem("Massnahme.VersicherungSollIstVergl.RisikokostenPrüfen").ToString();
                case teldarel.data.VersicherungSollIstVergleich.leer:
                    return new StringTableItem("Massnahme.VersicherungSollIstVergl.Sonst").ToString();
                default:
                    return string.Empty;
            }
        }
    }
}
