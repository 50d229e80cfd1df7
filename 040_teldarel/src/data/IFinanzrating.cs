/*
 * Declares an ID contract, a rating style enumeration and a rating contract whose Vorjahr method
 * returns another IFinanzrating.
 */
using Evdavik.Properties;
using System;

namespace teldarel.data
{
    public interface IIdentifier
    {
        Object ID();
        bool IDEmpty();
        bool IDEquals(Object refID);
    }

    public enum RatingStyle
    {
        Default,
        /// <summary>
        /// normal shares Default's underlying value, so the two names compare equal.
        /// </summary>
        normal = Default,
        EKQ,
        GKR
    }

    public interface IFinanzrating
    {
        bool BereinigungIMM();
        String Bezeichnung();
        Double[] Finanzkennzahlen();
        Double Rating();
        DateTime stichtag();
        IFinanzrating Vorjahr();
        RatingKennzahlen RatingKennzahlen();
    }
}
