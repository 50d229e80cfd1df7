namespace Evdavik.Threading
{
    public class JobLoop : IJob
    {
        public JobLoop(ILoop loop)
        {
            Loop = loop;
        }
        public int CurrentLoop { get; set; }

        ILoop Loop { get; }
        #region IJob Members

        /// <summary>
        /// The same JobLoop instance is handed out again for each new loop index, so CurrentLoop
        /// must be set before Run is called.
        /// </summary>
        public void Run()
        {
            // JobLoop might run several times with different loop counter
            Loop.RunLoop(CurrentLoop);
        }
        #endregion
    }


}
