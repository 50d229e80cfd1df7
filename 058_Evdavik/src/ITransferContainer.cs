/*
 * Contract for a string-keyed bag of values, read untyped through the indexer or typed through
 * GetItem and SetItem.
 */
namespace Evdavik
{
    public interface ITransferContainer
    {
        object this[string key] { get; set; }      
        bool UsePrivateHandling(string key);
        T GetItem<T>(string key);
        void SetItem<T>(string key, T value);
    }



}
