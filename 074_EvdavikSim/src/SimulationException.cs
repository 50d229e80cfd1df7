using System;

namespace Evdavik.Sim
{
    /// <summary>
    /// base class for sim exception that can be catched explicitly
    /// </summary>
    
    public class SimulationException : Exception
    {
        /// <summary>
        /// Explicit values starting at 1, so a default 0 matches no listed code.
        /// </summary>
        public enum errorcodes            
        {
            invalidparam = 1,
            notallauto = 2,
            korrelationdefinite = 3
        }
        public errorcodes ErrorCode;

        public SimulationException(errorcodes ErrorCode)
        {
            this.ErrorCode = ErrorCode;
        }
    }

    /// <summary>
    /// signalling user cancelation
    /// </summary>
    public class UserCancelException : Exception
    {
        public UserCancelException()
            : base()
        { }
    }
}
