/*
 * One shared instance whose Dispose does nothing, used as a neutral placeholder disposable.
 */
using System;

namespace norlebex.Risiken.Disposables
{
    internal sealed class EmptyDisposable : IDisposable
    {
        public static readonly EmptyDisposable Instance = new EmptyDisposable();

        private EmptyDisposable() { }

        public void Dispose()
        {
        }
    }
}
