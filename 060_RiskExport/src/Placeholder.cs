/*
 * Pairs a placeholder id with its Open XML element and governing headline level.
 */
using DocumentFormat.OpenXml;

namespace RiskExport
{
    public class Placeholder
    {
        public string? Id { get; set; }
        public OpenXmlElement? Element { get; set; }

        public int GoverningHeadlineLevel { get; set; }
    }
}
