/*
 * Calls the handler with the data captured at construction on the first Dispose only; the flag is
 * set first, so later calls return at once. The data may be null, the handler may not.
 */
using System;

namespace norlebex.Risiken.Disposables
{
    internal sealed class CustomDisposable<T> : IDisposable
    {
        private readonly T _data;
        private readonly Action<T> _handler;
        private bool _isDisposed;

        public CustomDisposable(T data, Action<T> handler)
        {
            _data = data;
            _handler = handler ?? throw new ArgumentNullException(nameof(handler));
        }

        public void Dispose()
        {
            if (_isDisposed)
            {
                return;
            }

            _isDisposed = true;

            _handler(_data);
        }
    }
}
