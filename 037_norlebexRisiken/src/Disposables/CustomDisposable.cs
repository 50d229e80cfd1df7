/*
 * Runs a required action on the first Dispose only; the flag is set before the action runs, so
 * repeated or re-entrant Dispose calls do nothing.
 */
using System;

namespace norlebex.Risiken.Disposables
{
    internal sealed class CustomDisposable : IDisposable
    {
        private readonly Action _handler;
        private bool _isDisposed;

        public CustomDisposable(Action handler)
        {
            _handler = handler ?? throw new ArgumentNullException(nameof(handler));
        }

        public void Dispose()
        {
            if (_isDisposed)
            {
                return;
            }

            _isDisposed = true;

            _handler();
        }
    }
}
