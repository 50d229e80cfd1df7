/*
 * Holds one replaceable inner disposable, starting with the empty one. Reset disposes the current
 * inner disposable before storing the next; once this holder is disposed, any later Reset disposes
 * the passed disposable at once instead of keeping it.
 */
using System;

namespace norlebex.Risiken.Disposables
{
    internal sealed class MutableDisposable : IDisposable
    {
        private IDisposable _innerDisposable = EmptyDisposable.Instance;
        private bool _isDisposed;

        public void Dispose()
        {
            if (_isDisposed)
            {
                return;
            }

            _isDisposed = true;

            _innerDisposable.Dispose();
        }

        public void Reset(IDisposable nextDisposable)
        {
            if (nextDisposable == null)
            {
                throw new ArgumentNullException(nameof(nextDisposable));
            }

            if (_isDisposed)
            {
                nextDisposable.Dispose();
                return;
            }

            _innerDisposable.Dispose();

            _innerDisposable = nextDisposable;
        }
    }
}
