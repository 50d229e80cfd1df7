/*
 * Creates one ActionABS per thread and alternative, but only for the regular stage. Each action
 * gets the shared data, the evaluation history and a credit rate computed from the thread's risk
 * factors and the start year. Initialize registers that history with depth 1, and
 * CreateStagedAction passes the handle along, so initialisation must come first.
 */
namespace norlebex.KreditSpiegel
{
    using System.CodeDom.Compiler;
    using norlebex.Divers;
    using norlebex.Risikofaktor;
    using Evdavik;
    using Evdavik.Compiler;
    using Evdavik.Properties;
    using Evdavik.Sim;

    public class EffectABS : Effect
    {
        #region Fields
        protected readonly DataAbs data;
        protected Int<IHistory> h_evaluation;
        protected readonly IThreadedFaktoreninventar rf;
        protected readonly ZinsDefinition zins;
        #endregion

        #region Constructors

        public EffectABS(string currency, IThreadedFaktoreninventar rf, ZinsDefinition zins, DataAbs data)
        {
            this.rf = rf;
            this.zins = zins;
            this.data = data;
        }
        #endregion

        public override IAction CreateStagedAction(ActionCreateParam param)
        {
            // Stages other than the regular one get no action.
            if (param.stage == StageID.regular)
                return new ActionABS(param.thread, param.alternative, data, h_evaluation, KZinsHelper.KreditZins(zins, rf[param.thread], data.beginyear));
            else return null;
        }
        public override void Dump(IndentedTextWriter writer)
        {
            base.Dump(writer);
            writer.WriteLine("gebucht wird auf Position liquideMittel/forderungenLuL");
        }
        public override void Initialize(Initializer ini)
        {
            base.Initialize(ini);
            // The history is registered only during the unknown initialisation step; other steps
            // leave h_evaluation untouched.
            if (ini.action == IniAction.unknown)
                h_evaluation = ini.History.RegisterHistory(data.evaluation.member, 1);
        }
        /// <summary>
        /// Adds liquideMittel and zinsaufwendungenNonDispo for reading and writing, and
        /// forderungenLuL for reading and adding, to what the base Effect claims.
        /// </summary>
        public override void Claim(EffectedPositions ep)
        {
            base.Claim(ep);
            ep.Add("liquideMittel", op.Read_Write);
            ep.Add("forderungenLuL", op.Read_Add);
            ep.Add("zinsaufwendungenNonDispo", op.Read_Write);
        }
    }
}
