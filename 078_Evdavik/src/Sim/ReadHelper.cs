/*
 * Extracts a ResultName from an XML node and accepts several layouts. These are a Name child with
 * attributes, a Name child whose text joins name, period and alternative with underscores, or name
 * attributes placed directly on the node.
 */
using Evdavik.DropZone;

namespace Evdavik.Sim
{
    public static class ReadHelper
    {
        public static ResultName ToResultName(this System.Xml.XmlNode elem)
        {
            System.Xml.XmlNode name = elem.SelectSingleNode("Name");
            if (name != null)
            {
                if (name.Attributes["Name"] !=null )
                {
                    string n = name.Attributes["Name"].Value.ToString();
                    // The period comes from the period attribute, otherwise from the year
                    // attribute, otherwise from a period child element, and otherwise it is 0.
                    int period = name.Attributes["period"]!=null?name.Attributes["period"].ToInt(): (name.Attributes["year"] != null ? name.Attributes["year"].ToInt() : (name.SelectSingleNode("period") != null ? name.SelectSingleNode("period").ToInt() : 0));
                    return (new ResultName(n, period, name.Attributes["alternative"].ToInt()));

                }
                string[] split = name.InnerText.Split('_');
                // The text splits into name, period and alternative only when there are exactly
                // three parts and the last two are integers. "Revenue_3_1" gives (Revenue, 3, 1),
                // while "cash_flow_3" keeps the whole text with period and alternative 0.
                if (split.Length == 3 && int.TryParse(split[1], out int period1) && int.TryParse(split[2], out int alternative2))
                {
                    return (new ResultName(split[0], period1, alternative2));
                }
                else return (new ResultName(name.InnerText, 0, 0));
            }
            else if (elem.Attributes["name"] != null)
                return (new ResultName(elem.Attributes["name"].Value, elem.Attributes["period"].ToInt(), elem.Attributes["alt"].ToInt()));
            else if (elem.Attributes["Name"] != null)
            {
                string[] split = elem.Attributes["Name"].Value.Split('_');
                if (split.Length == 3 && int.TryParse(split[1], out int period1) && int.TryParse(split[2], out int alternative2))
                    return (new ResultName(split[0], period1, alternative2));
                else return (new ResultName(elem.Attributes["Name"].Value, 0, 0));
            }
            else return (default(ResultName));
        }
    }
}
