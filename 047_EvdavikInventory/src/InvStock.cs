/*
 * Declares the contracts for a control that holds an article with its preview, and for a store of
 * inventories looked up by string key.
 */
using Evdavik.Properties;

namespace Evdavik.Inventory{
public interface IArticleControl
    {
        Evdavik.Inventory.Article Article { get; set; }
        Evdavik.Inventory.ArticlePreview Preview { get; }
    }

public interface IInventoryStock
    {
        Evdavik.Inventory.Inventar GetInventar(string key);
        bool Contains(string key);
        void AddInventar(Evdavik.Inventory.Inventar inv);
    }

}
