namespace Evdavik.Documents
{
    // using Interchange; (no such namespace in the program)
    using Evdavik;

    /// <summary>
    /// Resolves extension services by typed key, so the key fixes the service type returned.
    /// </summary>
    public interface IExtensionServiceProvider
    {
        T GetService<T>(ExtensionKey<T> key) where T : class;
    }
}
