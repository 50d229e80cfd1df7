/*
 * Beta epsilon process that keeps the base parameters but switches Drawing to PerLoop, which
 * RFBeta.InitializeRandom passes when registering epsilon.
 */
namespace Evdavik.TimeSeries.Processes.EpsProcesses
{
    using Evdavik.Sim;
    using Evdavik.Destiny;
    // using Evdavik.Destiny.Transformation;
    using Evdavik.Framework;
    using Evdavik.Services;


    [EpsProcess("BetaL", "Beta (einmalig gezogen)")]
    public class RFBetaL : RFBeta
    {
        public override void Initialize()
        {
            base.Initialize();

            this.label = Central.Instance.Translator()["RF.BetaL"];
            this.ID = "BetaL";
            Drawing = Evdavik.Destiny.Destiny.Drawing.PerLoop;
        }
    }
}
