/*
 * Holds the color values used by the export as hex strings, all of them compile-time constants.
 */
namespace RiskExport
{
    internal static class Colors
    {
        public const string White = "FFFFFF";
        public const string Green = "92D050";
        public const string LightGreen = "A7D050";
        public const string Yellow = "FFC000";
        public const string Rosa = "CD5C5C";
        public const string LightRosa = "F08080";
        public const string Red = "FF0000";
        public const string DarkRed = "8B0000";
        public const string DarkGreen = "006600";
        public const string Gray = "D9D9D9";
        public const string OrangeRed = "FF4500";
        public const string OliveDrab = "6B8E23";
        public const string Orange = "FFA500";
        /// <summary>
        /// Unlike the entries above, these two values start with '#' and use lowercase digits, so
        /// callers receive them in exactly that form.
        /// </summary>
        public const string LightOrange = "#ffc000";
        public const string SteelBlue = "#4682b4";
    }
}
