/*
 * Builds three named number-format clusters: "Monate", "unitless" and "currency". Each cluster
 * pairs a unit format with the same one-digit percent format. In each, a FormatMatch maps the slot
 * keys "currency" and "percent" to the names of the currency items handed to NumberFormatCluster.
 * The clusters differ only in what the "currency" slot points to and that item's digits and text.
 */
using teldarel.common;
using System.Collections.Generic;

namespace norlebex.Immo
{
  public class NumberFormats
  {
    /// <summary>
    /// Uses the default case-sensitive comparer, and the indexer writes in the constructor would
    /// overwrite an existing key.
    /// </summary>
    public readonly Dictionary<string, NumberFormatCluster> Cluster = new Dictionary<string, NumberFormatCluster>();

    public NumberFormats()
    {
      {
        var matches = new FormatMatch();
        // Here the "currency" slot maps to the "Monate" item, so it shows months with 0 digits
        // instead of money.
        matches.AddMatch("currency", "Monate");
        matches.AddMatch("percent", "percent");

        var items = new currency[]
        {
          new currency { name = "Monate", digits = 0, text = "Monate"},
          new currency { name = "percent", digits = 1, text = "%", exponent = -2}
        };

        Cluster["Monate"] = new NumberFormatCluster(items, matches);
      }

      {
        var matches = new FormatMatch();
        // The unit item has empty text and 0 digits, so values show as bare whole numbers.
        matches.AddMatch("currency", "unitless");
        matches.AddMatch("percent", "percent");

        var items = new currency[]
        {
          new currency { name = "unitless", digits = 0, text = string.Empty},
          new currency { name = "percent", digits = 1, text = "%", exponent = -2}
        };

        Cluster["unitless"] = new NumberFormatCluster(items, matches);
      }

      {
        var matches = new FormatMatch();
        // Only this cluster maps the slot to a real money format, with 2 digits and a euro sign.
        matches.AddMatch("currency", "currency");
        matches.AddMatch("percent", "percent");

        var items = new currency[]
        {
          new currency { name = "currency", digits = 2, text = "€"},
          new currency { name = "percent", digits = 1, text = "%", exponent = -2}
        };

        Cluster["currency"] = new NumberFormatCluster(items, matches);
      }
    }
  }
}
