using System;
using System.Threading.Tasks;
using Evdavik.Framework.Katalog;

namespace StratNav
{
    /// <summary>
    /// Loads catalog elements in the background during start-up, so their objects are ready when the
    /// program first asks for them. An element that fails here is loaded (and its error reported) on
    /// that first request instead.
    /// </summary>
    public static class KatalogLoader
    {
        public static Task LoadAsync(IKatalogElement element)
        {
            if (!(element is Frame.Katalog.KatalogElement ke))
                return Task.CompletedTask;
            return Task.Run(() =>
            {
                try { ke.EnsureLoadObject(); }
                catch (Exception) { }
            });
        }
    }
}
