// Evdavik.SException: used by 005 BasicApp (VB) and 079.
// (Evdavik.Message is in 005_EvdavikBasicApp/src/Message.vb: here it would hide System.Windows.Forms.Message.)
using System;

namespace Evdavik
{
    /// <summary>Stops the start-up (NavBase.Program.Init sets abort); passed on, never retried.</summary>
    public class SException : Exception
    {
        public SException() { }
        public SException(string message) : base(message) { }
        public SException(string message, Exception inner) : base(message, inner) { }
    }
}
