/*
 * Abstract mill that turns an integer choice into one concrete mill. It always declares the choice
 * as an input, and once that choice is supplied, it adds the created mill to the workflow for the
 * caller to visit.
 */
namespace Investigator
{
    public abstract class FactoryMill : IMill
    {
        protected abstract IMill CreateMill(int choice);
        string m_choiceKey;
        protected object[] m_choices;

        string m_millName;

        private string Group;

        public FactoryMill(string choiceKey, string millName, string Group)
        {
            m_choiceKey = choiceKey;
            m_millName = millName;
            Name = GetType().FullName;
            this.Group = Group;
        }

        
        public string Name { get; set; }

        public void GetWorkflow(Workflow w, Supplys supply)
        {
            w.AddInput(new Requirement(m_choiceKey, typeof(int), ExpectedSource.Choice) { rangeofvalues = m_choices, Group=Group });
            if (supply.ContainsKey(m_choiceKey)) {
                // The created mill is renamed to m_millName; a null result adds nothing.
                var mill = CreateMill(supply[0,m_choiceKey]);
                if (mill != null) { mill.Name = m_millName; w.mills.Add(mill); }
            }
        }




    }
}
