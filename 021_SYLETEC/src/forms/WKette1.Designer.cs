namespace SYLETEC.forms;

using System.Windows.Forms;

 [global::Microsoft.VisualBasic.CompilerServices.DesignerGenerated()]
public partial class WKette1 : Evdavik.BaseCtrl.BaseControl
{
    /// <summary>
/// Required designer variable.
/// </summary>
    private System.ComponentModel.IContainer components;

    /// <summary>
/// Clean up any resources being used.
/// </summary>
    /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
    protected override void Dispose(bool disposing)
    {
        if (disposing)
        {
            if (components is not null)
            {
                components.Dispose();
            }
        }

        base.Dispose(disposing);
    }

    [global::System.Diagnostics.DebuggerStepThrough()]
    private void InitializeComponent()
    {
        HeadedTable1 = new Evdavik.Elements.Table.HeadedTable();
        toolbar = new Evdavik.Elements.Table.TableTools();
        SuspendLayout();
        // 
        // HeadedTable1
        // 
        HeadedTable1.Anchor = (AnchorStyles)(AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right);
        HeadedTable1.Location = new System.Drawing.Point(44, 14);
        HeadedTable1.matrix = null;
        HeadedTable1.Name = "HeadedTable1";
        HeadedTable1.Size = new System.Drawing.Size(645, 232);
        HeadedTable1.TabIndex = 0;
        HeadedTable1.title = "";
        // 
        // toolbar
        // 
        toolbar.ButtonSize = new System.Drawing.Size(22, 22);
        toolbar.Cursor = Cursors.IBeam;
        toolbar.Dock = DockStyle.None;
        toolbar.DropDownArrows = true;
        toolbar.Location = new System.Drawing.Point(7, 14);
        toolbar.Name = "toolbar";
        toolbar.ShowToolTips = true;
        toolbar.Size = new System.Drawing.Size(29, 171);
        toolbar.TabIndex = 1;
        // 
        // WKette1
        // 
        AutoScroll = true;
        Controls.Add(toolbar);
        Controls.Add(HeadedTable1);
        Name = "WKette1";
        Size = new System.Drawing.Size(697, 258);
        ResumeLayout(false);
    }

    [global::System.Runtime.CompilerServices.AccessedThroughProperty("HeadedTable1")]
    private Evdavik.Elements.Table.HeadedTable _HeadedTable1;

    internal virtual Evdavik.Elements.Table.HeadedTable HeadedTable1
    {
        [global::System.Diagnostics.DebuggerNonUserCode()]
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
        get
        {
            return _HeadedTable1;
        }

        [global::System.Diagnostics.DebuggerNonUserCode()]
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
        set
        {
            _HeadedTable1 = value;
        }
    }

    [global::System.Runtime.CompilerServices.AccessedThroughProperty("toolbar")]
    private Evdavik.Elements.Table.TableTools _toolbar;

    internal virtual Evdavik.Elements.Table.TableTools toolbar
    {
        [global::System.Diagnostics.DebuggerNonUserCode()]
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
        get
        {
            return _toolbar;
        }

        [global::System.Diagnostics.DebuggerNonUserCode()]
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
        set
        {
            var withEventsField__toolbar = _toolbar;
            if (withEventsField__toolbar is not null)
            {
                withEventsField__toolbar.ButtonClick -= toolbar_ButtonClick;
            }

            _toolbar = value;
            withEventsField__toolbar = _toolbar;
            if (withEventsField__toolbar is not null)
            {
                withEventsField__toolbar.ButtonClick += toolbar_ButtonClick;
            }
        }
    }
}
