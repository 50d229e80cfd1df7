/*
 * Factory helpers: a shared no-op disposable, a fresh MutableDisposable, and Subscribe, which
 * calls add now and returns a disposable passing the same handler to remove once.
 */
using System;

namespace norlebex.Risiken.Disposables
{
    internal static class Disposable
    {
        public static IDisposable Empty() => EmptyDisposable.Instance;

        public static MutableDisposable Mutable() => new MutableDisposable();

        public static IDisposable Subscribe<T>(Action<T> add, Action<T> remove, T handler)
        {
            add(handler);
            return new CustomDisposable<T>(handler, remove);
        }
    }
}
