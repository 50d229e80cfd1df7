/*
 * Tracks which stage a simulation thread is in and when it changed. StageTo appends each change
 * and its period to two parallel arrays, StageOfPeriod looks back through that history, and
 * StagePeriod counts periods since the latest change. Reset returns to the regular stage with an
 * empty history.
 */
using System;
namespace Evdavik.Sim
{
	public class StageController
	{
		public delegate void StageChangedHandler(StageController controller, IDType<Stage> stage);

		protected IDType<Stage> m_stage;
		protected readonly IDType<Stage>[] m_stageorder;
		protected readonly int[] m_changeperiods;
		protected readonly Competence m_competence;
		protected int m_lastchange;

		public StageController(int threadnr, int alternative, IReadonlyStageManager manager)
		{
			if (manager == null)
				throw new ArgumentNullException("StageManager");
			if (manager.Stages.Count == 0)
				throw new ArgumentException("StageManager.Count==0");
			m_stage = StageID.regular;
			Manager = manager;
			m_competence = new Competence(-1, alternative, threadnr);
			m_stageorder = new IDType<Stage>[manager.Stages.Count];
			m_changeperiods = new int[manager.Stages.Count];
			// Slot 0 holds the regular stage from period 0, so the arrays leave room for
			// Stages.Count - 1 changes before StageTo runs past their end.
			m_stageorder[0] = StageID.regular;
			m_changeperiods[0] = 0;
			m_lastchange = 0;
		}
		public IReadonlyStageManager Manager { get; }
		public StageChangedHandler StageChanged { get; set; }

		public void Reset(ActionParameter param)
		{
			m_stage = StageID.regular;
			m_lastchange = 0;
		}
		public IDType<Stage> StageOfPeriod(int period)
		{
			if (m_lastchange == 0)
			{
				return StageID.regular;
			}
			// Returns the stage in effect before the first change whose period is at or after
			// period: after a change at period 5, periods up to 5 give regular and later ones the
			// new stage.
			for (int i = 1; i <= m_lastchange; i++)
			{
				if (period <= m_changeperiods[i])
					return m_stageorder[i - 1];
			}
			return m_stage;
		}
		public void StageTo(int period, IDType<Stage> stage)
		{
			m_stage = stage;
			m_lastchange++;
			m_stageorder[m_lastchange] = stage;
			m_changeperiods[m_lastchange] = period;
			StageChanged?.Invoke(this, stage);
		}
		public int StagePeriod(int period)
		{
			// With no change recorded, slot 0 holds period 0, so the result is period itself.
			return period - m_changeperiods[m_lastchange];
		}

		public IDType<Stage> Stage
		{
			get
			{
				return m_stage;
			}
		}
		public Competence Competence
		{
			get
			{
				return m_competence;
			}
		}
	}
}
