/*
 * Registers random sources by name, each yielding an Int<Dispenser> index that Find, FindGlobal
 * and FindExtern look up later. The allocator and drawing mode decide how values are drawn; the
 * sample buffer provider is optional.
 */
using Evdavik.Destiny;
// using Evdavik.Summary;
using System;

namespace Evdavik.TimeSeries
{
    public interface IRandomInitializer
    {
        Int<Dispenser> Register(string name, Destiny.IAllocator sch, Destiny.Destiny.Drawing drawing, ISampleBufferProvider sbp = null);
        void AddRegister(Int<Dispenser> index, Destiny.IAllocator sch, Destiny.Destiny.Drawing drawing);

        void RegisterNegPeriod(int years);
        bool Contains(string name);
        Int<Dispenser> Find(string name);
        Int<Dispenser> FindGlobal(string name);

        Int<Dispenser> FindExtern(string extern_rfid, string name);
        void CallBackWhenFinished(Action action);
    }
}
