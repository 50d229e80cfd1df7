/*
 * A loop interface driven by an iteration number, plus combinable termination flags.
 */
using System;

namespace Evdavik.Threading {
    public interface ILoop {
        void RunLoop(int loop); // loop=0 is required to initialize the loop
    }

    [Flags]
    public enum TerminationFlag {
        /// <summary>
        /// Aliases share bits: CanceledByQuestion equals Userabort, and ThreadException equals
        /// Errorabort.
        /// </summary>
        Unknown = 0, None = Unknown, Userabort = 1, Errorabort = 2, CanceledByQuestion = Userabort, ThreadException = Errorabort, 
        Success = 0x80,
        Successfull = Success
    }
}
