using System;

namespace Evdavik.AppComposition.Markup
{
    /// <summary>
    /// ISwitchConverter-Implementierung für die MemberValue eines AppSwitch.
    /// </summary>
    /// <remarks>
    /// Die ISwitchConverter Implementierung kapselt den Konvertierungsprozess für die MemberValue einer AppSwitch.
    /// Die konvertierten Objekte dienen dem Zugriff auf den jeweiligen Wert und können beliebige Implementierungen haben.
    /// Daher ist es für jeden verschiedenen Typ der MemberValue möglich einen eigenen SwitchConverter zu implementieren.
    /// </remarks>
    public interface ISwitchConverter
    {
        /// <summary>
        /// Rückgabe eines AppSwitchs von Typ SwitchType mit Wert MemberValue
        /// </summary>
        /// <param name="SwitchType">Typ der Markierung</param>
        /// <param name="MemberValue">String Repräsentation des Wertes</param>
        /// <returns>AppSwitch mit SwitchType Wert MemberValue</returns>
        /// <remarks>
        /// Die Implementierung kann Objekte im Konvertierungsprozess vorhalten.
        /// Der Aufruf dieser ist abhängig von der verwendeten Implementierung.
        /// Diese kann im Rahmen der Konvertierung auf andere AppObjekte zugreifen.
        /// Ein Beispiel dafür ist die Implementierung von EnumConverter.
        /// Hier wird die Element der Referenzierten Enumeration von der gegebenen ApplikationsKomposition herausgesucht.
        /// Diese Vorgehensweise kann gewünschte Ergebnisse unterminieren, insbesondere wenn die Enumeration
        /// mehrere Male mit einer Order der gleichen ApplikationsKomposition instantiiert wurde.
        /// Die SwitchConverter sind wenn möglich immer anderen AppObjektDomänenklassen vorzuziehen.
        /// </remarks>
        object StringToObject(Type SwitchType, string MemberValue);

        /// <summary>
        /// Rückgabe der String Repräsentation von Wert CustomValue eines AppSwitch von Typ SwitchType
        /// </summary>
        /// <param name="SwitchType">Typ der Markierung</param>
        /// <param name="CustomValue">Wert als benutzerdefiniertes Objekt</param>
        /// <returns>Wert CustomValue von AppSwitch mit Typ SwitchType</returns>
        /// <remarks>
        /// Die Implementierung kann Objekte im Konvertierungsprozess vorhalten.
        /// Der Aufruf dieser ist abhängig von der verwendeten Implementierung.
        /// Diese kann im Rahmen der Konvertierung auf andere AppObjekte zugreifen.
        /// Ein Beispiel dafür ist die Implementierung von EnumConverter.
        /// Hier wird die Element der Referenzierten Enumeration von der gegebenen ApplikationsKomposition herausgesucht.
        /// Diese Vorgehensweise kann gewünschte Ergebnisse unterminieren, insbesondere wenn die Enumeration
        /// mehrere Male mit einer Order der gleichen ApplikationsKomposition instantiiert wurde.
        /// SwitchConverter sind wenn möglich immer anderen AppObjektDomänenklassen vorzuziehen.
        /// </remarks>
        string ObjectToString(Type SwitchType, object CustomValue);
    }
}
