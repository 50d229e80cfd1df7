/*
 * Declares a contract that supplies an article, its control, and a MitUmschichtung flag.
 */
namespace norlebex.Anlagen
{
    public interface IArticleCreator
    {
        Evdavik.Inventory.IArticleControl CreateForm();
        Evdavik.Inventory.Article CreateArticle();
        bool MitUmschichtung
        {
            get;
        }

    }
}
