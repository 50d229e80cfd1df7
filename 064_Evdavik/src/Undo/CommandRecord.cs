using System.Collections.Generic;

namespace Evdavik.Undo
{
    /// <summary>
    /// CommandRecord contains a name and a sequence list of Commands.
    /// </summary>
    /// <remarks>
    /// A currently draw bold glyph might have a CommandRecord name
    /// "BoldGlyph" with Commands for each DataItem that is modified.  
    /// <para/>
    /// Before
    /// <code>
    ///  A 91 91_2 IFT10;
    ///  A 92 92_1 IFT10 [B];
    ///  A 92 92_2 IFT10;
    /// </code>
    /// After with "UndstackList: BoldGlyph Label"
    /// <code>
    ///  A 91 91_2 IFT10 [B];
    ///  A 92 92_1 IFT10 [B];
    ///  A 92 92_2 IFT10 [B];
    /// </code>
    /// </remarks>
    public class CommandRecord
    {
        public CommandRecord(string name)
        {
            this.m_name     = new CommandName(name);
            this.m_executed = 0;
            m_Commands = new List<Command>();
        }

        //! public constructor
        public CommandRecord(CommandName name)
        {
            this.m_name     = name;
            this.m_executed = 0;
            m_Commands      = new List<Command>();
        }

        //! public constructor
        public CommandRecord(string name, bool executed)
        {
            this.m_name     = new CommandName(name);
            this.m_executed = (executed) ? 1:0;
            m_Commands      = new List<Command>();
        }


        public bool IsEmpty { get { return m_Commands.Count== 0; } }

        public void AddCommand(Command command)
        {
            m_Commands.Add(command);
        }
        
        public string Name  { get { return m_name.InternalName; } }
        public string Label { get { return m_name.Label; } }


        /// <summary>
        /// Stops at the first command that returns false and returns false; commands already run in
        /// this pass stay run.
        /// </summary>
        protected bool Rollup(Command.commandmode mode)
        {
            // undo must pop things off in reverse order
            if (mode == Command.commandmode.undo)
            {
                // Undo walks backwards so each command sees the state the later commands left,
                // e.g. three commands undo in order 2, 1, 0.
                for (int i=m_Commands.Count-1; i>=0; i--)
                {
                    if (!m_Commands[i].Execute(mode)) return false;
                }
            }
            else
            {
                // Perform execute and redo in the order they occured
                for (int i=0; i<m_Commands.Count; i++)
                {
                    if (!m_Commands[i].Execute(mode)) return false;
                }
            }
            return true;
        }

        protected List<Command> m_Commands;
        protected CommandName m_name;
        protected int m_executed;   // 1 true 
    }


}
