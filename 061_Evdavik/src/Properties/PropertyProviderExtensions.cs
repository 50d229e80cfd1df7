/*
 * Adds an absolute amount to a double property, either through the accessor's own IAdd or by
 * turning the amount into a growth factor for PropertyProvider.GrowItem.
 */
namespace Evdavik.Properties
{
    using Evdavik.Algebra;

    public static class PropertyProviderExtensions
    {
        /// <summary> Vergroessert mit Addition. </summary>
        /// <param name="acc">           der Propertyzugriff</param>
        /// <param name="absoluteValue"> der Additionszuwachs</param>
        /// <returns> Wahr falls erfolgreich. </returns>
        public static bool GrowItemAdditive(this PropertyProvider propertyProvider, IPropertyAccessor<double> acc, double absoluteValue)
        {
            var add = acc as IAdd;
            if (add != null)
            {
                add.Add(propertyProvider, absoluteValue);
                return true;
            }
            var value = acc[propertyProvider];
            // No factor can move a zero value, so false reports that nothing changed.
            if (value == 0)
                return false;
            
            // With a value of 4 and an amount of 2, the factor is 1 + 2/4 = 1.5, so 4 becomes 6.
            propertyProvider.GrowItem(acc, 1 + absoluteValue / value);
            return true;
        }

        public static bool GrowItemAdditive(this PropertyProvider propertyProvider, string  item,double absoluteValue)
        {
            return GrowItemAdditive(propertyProvider, propertyProvider.Template.SafeAccessorOf<double>(item), absoluteValue);
        }
    }
}
