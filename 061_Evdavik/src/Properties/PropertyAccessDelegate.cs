/*
 * Callback signature reporting a sender, an accessed key and its access style.
 */
using System;

namespace Evdavik.Properties
{
    public delegate void PropertyAccessDelegate(IDebugNotify sender, String key, DebugAccessStyle access);
}
