/*
 * Connects the application-wide Undo and Redo commands to one CommandStack at a time. The
 * constructor registers the click actions with CommandAgent.Main. Initialize attaches two split
 * buttons and gives each a drop-down holding a list box. UndoTarget picks the stack whose Modified
 * event keeps both commands' Enabled state current, and each opening drop-down is refilled with
 * that stack's labels. The button actions read UndoTarget directly, so they rely on a stack having
 * been set.
 */
using System;
using System.Windows.Forms;
using Evdavik.Commands;

namespace Evdavik.Undo
{
    /// <summary>
    /// UndoAgent convienience API to supports undo commands.
    /// </summary>
    /// <remarks>
    /// Binds the ToolStripSplitButton(s) menu items Undo and Redo to a provided 
    /// CommandStack instance. <br/>
    /// (This support was added 28-Sep-2005 at version 5.0.0.0022)
    /// </remarks>
    public class UndoAgent
    {
        /// <summary>
        /// CommandAgent.Main must already exist; the actions are registered before Initialize can
        /// add any buttons.
        /// </summary>
        public UndoAgent()
        {
            // Undo and Redo are exposed as popup "split buttons".
            // We need to populate the actions and "drop down list".
            CommandAgent.Main.SetCommand("Undo", toolEditUndo_ButtonClick);
            CommandAgent.Main.SetCommand("Redo", toolEditRedo_ButtonClick);
        }
        
        public CommandStack UndoTarget 
        { 
            get { return m_target; } 
            set 
            {
                // Detaching from the old stack first keeps a replaced stack from updating the
                // commands.
                if (m_target!=null) 
                    m_target.Modified -= new CommandStack.ModifiedHandler(this.OnUndostackModified);
                
                m_target= value;

                // With no stack both commands are disabled; with one they are enabled here and
                // then corrected by the call below.
                CommandAgent.Main["Undo"].Enabled = m_target != null;
                CommandAgent.Main["Redo"].Enabled = m_target != null;

                if (m_target!=null) 
                {
                    m_target.Modified += new CommandStack.ModifiedHandler(this.OnUndostackModified);
                    // Modified fires only on later changes, so calling it once now gives the right
                    // Enabled state for a stack that already holds records.
                    OnUndostackModified(m_target);
                }
            } 
        }

        /// <summary>
        /// Each drop-down's only item is a ToolStripControlHost wrapping a list box; the opening
        /// handlers rely on it being DropDownItems[0].
        /// </summary>
        public void Initialize(ToolStripSplitButton toolEditUndo, ToolStripSplitButton toolEditRedo)
        {
            // Perform Undo Initialization.
            CommandAgent.Main["Undo"].AddItem(toolEditUndo);    
            CommandAgent.Main["Redo"].AddItem(toolEditRedo);

            this.undoDropDown = new ToolStripDropDown();

            toolEditUndo.DropDown             = undoDropDown;
            toolEditUndo.DropDown.Padding     = Padding.Empty;
            toolEditUndo.AutoToolTip = false;

            ListBox lb = new ListBox { IntegralHeight = false , Width = 100};
            lb.MouseMove += new MouseEventHandler(listBox_MouseMove);
            lb.MouseLeave += new EventHandler(listBox_MouseLeave);
            // MultiSimple lets the mouse-move handler keep several rows selected at once.
            lb.SelectionMode = SelectionMode.MultiSimple;
            lb.Click += new EventHandler(listBoxUndo_Click);

            ToolStripControlHost tsh = new ToolStripControlHost(lb);
            tsh.Margin = Padding.Empty;

            toolEditUndo.DropDownItems.Add(tsh);
            toolEditUndo.DropDownOpening +=
                new EventHandler(toolEditUndo_DropDownOpening);
            

            // Perform Redo Initialization
            this.redoDropDown = new ToolStripDropDown();

            toolEditRedo.DropDown         = redoDropDown;
            toolEditRedo.DropDown.Padding = Padding.Empty;
            toolEditRedo.AutoToolTip = false;

            lb = new ListBox { IntegralHeight = false, Width = 100 };
            lb.MouseMove += new MouseEventHandler(listBox_MouseMove);
            lb.MouseLeave += new EventHandler(listBox_MouseLeave);
            lb.SelectionMode = SelectionMode.MultiSimple;
            lb.Click += new EventHandler(listBoxRedo_Click);

            tsh = new ToolStripControlHost(lb);
            tsh.Margin = Padding.Empty;

            toolEditRedo.DropDownItems.Add(tsh);
            toolEditRedo.DropDownOpening +=
                new EventHandler(toolEditRedo_DropDownOpening);
        }

        /// <summary>
        /// A click in the list only closes the drop-down.
        /// </summary>
        private void listBoxUndo_Click(object sender, EventArgs e)
        {
            this.undoDropDown.Close();
        }

        private void listBoxRedo_Click(object sender, EventArgs e)
        {
            this.redoDropDown.Close();
        }
        /// <summary>
        /// Forgetting the recorded row makes the next mouse move rebuild the selection.
        /// </summary>
        private void listBox_MouseLeave(object sender, EventArgs e)
        {
            lastSelectedIndex = -1;
        }

        /// <summary>
        /// Rebuilds the highlight from the pointer position. Scanning from the last row upward, the
        /// row under the pointer is recorded in lastSelectedIndex and every row with a lower index
        /// is selected. With five labels and the pointer on row 2, rows 0 and 1 end up selected.
        /// </summary>
        private void listBox_MouseMove(object sender, MouseEventArgs e)
        {
            ListBox lb = sender as ListBox;
            bool found = false;
            // If the pointer is still inside the recorded row, and that index is above zero, the
            // selection is left untouched.
            if (lastSelectedIndex > 0)
                if (lb.GetItemRectangle(lastSelectedIndex).Contains(e.Location))
                    return;

            lb.BeginUpdate();

            lb.SelectedItems.Clear();
            for (int i = lb.Items.Count - 1; i >= 0; i--)
            {
                if (!found && lb.GetItemRectangle(i).Contains(e.Location))
                {
                    found = true;
                    lastSelectedIndex = i;
                }
                else if (found)
                    lb.SetSelected(i, true);
            }

            lb.EndUpdate();
        }
        int lastSelectedIndex = -1;

        #region ButtonClickHandlers
        private void toolEditUndo_ButtonClick(object sender, EventArgs e)
        {
            if (m_target.CanUndo)
                m_target.Undo();
        }

        private void toolEditRedo_ButtonClick(object sender, EventArgs e)
        {
            if (m_target.CanRedo)
                m_target.Redo();
        }

        private void toolEditUndo_DropDownOpening(object sender, EventArgs e)
        {
            ListBox listbox = (ListBox)((ToolStripControlHost)
                ((ToolStripSplitButton)sender).DropDownItems[0]).Control;

            listbox.BeginUpdate();
            listbox.Items.Clear();
            // Stack.ToArray returns items in pop order, so the most recent undoable action is
            // listed first.
            listbox.Items.AddRange(m_target.UndoCommandList());
            listbox.EndUpdate();
        }

        private void toolEditRedo_DropDownOpening(object sender, EventArgs e)
        {
            ListBox listbox = (ListBox)((ToolStripControlHost)
                ((ToolStripSplitButton)sender).DropDownItems[0]).Control;

            listbox.BeginUpdate();
            listbox.Items.Clear();
            listbox.Items.AddRange(m_target.RedoCommandList());
            listbox.EndUpdate();
        }
        #endregion
        
        #region OnModified
        /// <summary>
        /// Runs on every Modified event, so the commands follow CanUndo and CanRedo after each add,
        /// undo, redo or clear.
        /// </summary>
        private void OnUndostackModified(CommandStack undo)
        {
            CommandAgent.Main["Undo"].Enabled = undo.CanUndo;
            CommandAgent.Main["Redo"].Enabled = undo.CanRedo;
        }
        #endregion

        // Fields

        ToolStripDropDown undoDropDown;
        ToolStripDropDown redoDropDown;
        protected CommandStack m_target;
    }
}
