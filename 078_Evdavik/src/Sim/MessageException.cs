/*
 * An exception type that carries only a message and adds nothing to Exception.
 */
using System;

namespace Evdavik.Sim
{
    public class MessageException : Exception
    {
        public MessageException(string message) : base(message)
        {
        }
    }
}
