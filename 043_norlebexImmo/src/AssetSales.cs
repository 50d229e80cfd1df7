/*
 * Wraps one bindable list of asset sales, created with the object and never replaced.
 */
using Evdavik.Distribution;
using System.ComponentModel;
using System.Xml.Serialization;

namespace norlebex.Immo
{
    public class AssetSales
    {
        [XmlElement()]
        public readonly BindingList<AssetSale> sales = new BindingList<AssetSale>();  
    }
}
