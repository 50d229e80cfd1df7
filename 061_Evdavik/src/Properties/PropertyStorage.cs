/*
 * Holds one boxed value per storage slot of a template, each filled with that slot's default data
 * and addressed by StorageIndex.
 */
namespace Evdavik.Properties
{
    using Manipulation;
    using Structures;

    /// <summary>
    /// Datenspeicher der Eigenschaftswerte
    /// </summary>
    public class PropertyStorage
    {
        readonly object[] values;

        public PropertyStorage(PropertyStorageTemplate pst)
        {
            // With a zero count, no array is created and values stays null.
            if(pst.Count>0)
            {
                values = new object[pst.Count];
                for (int i = 0; i < pst.Count; i++)
                     values[i] = pst[i].CreateDefaultData();
            }
        }

        public object this[StorageIndex index]
        {
            get { return values[index.Index]; }
            set { values[index.Index]=value; }
        }
    }
}
