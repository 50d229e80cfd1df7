using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Evdavik;
using Evdavik.Documents;
using Evdavik.BaseCtrl;
using Evdavik.TransferItems;
using Evdavik.Controls;
using Evdavik.Formatting;
using Evdavik.Elements.Table;

namespace norlebex.WK.Forms
{
public class WKette : BaseControl
{

  public WKette()
  {
    InitializeComponent();
  }
  //Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
  protected override void Dispose(bool disposing)
  {
    if(disposing && components != null)
      components.Dispose();
    
    base.Dispose(disposing);
  }

  //Für Windows Form-Designer erforderlich
  private System.ComponentModel.IContainer components;
  internal GroupBox GroupBox1;
  internal HeadedTable HeadedTable1;
  internal TableTools TableTools1;

  //HINWEIS: Die folgende Prozedur ist für den Windows Form-Designer erforderlich
  //Sie kann mit dem Windows Form-Designer modifiziert werden.
  //Verwenden Sie nicht den Code-Editor zur Bearbeitung.
  [System.Diagnostics.DebuggerStepThrough()]
  private void InitializeComponent()
  {
    this.GroupBox1 = new System.Windows.Forms.GroupBox();
    this.HeadedTable1 = new HeadedTable();
    this.TableTools1 = new TableTools();
    this.GroupBox1.SuspendLayout();
    this.SuspendLayout();
    //
    //GroupBox1
    //
    this.GroupBox1.Anchor = (((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
                    | System.Windows.Forms.AnchorStyles.Left) 
                    | System.Windows.Forms.AnchorStyles.Right);
    this.GroupBox1.BackColor = System.Drawing.Color.Transparent;
    this.GroupBox1.Controls.AddRange(new System.Windows.Forms.Control[] {this.HeadedTable1, this.TableTools1});
    this.GroupBox1.Location = new System.Drawing.Point(4, 2);
    this.GroupBox1.Name = "GroupBox1";
    this.GroupBox1.Size = new System.Drawing.Size(740, 236);
    this.GroupBox1.TabIndex = 77;
    this.GroupBox1.TabStop = false;
    //
    //HeadedTable1
    //
    this.HeadedTable1.Anchor = (((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
                    | System.Windows.Forms.AnchorStyles.Left) 
                    | System.Windows.Forms.AnchorStyles.Right);
    this.HeadedTable1.Location = new System.Drawing.Point(52, 18);
    this.HeadedTable1.matrix = null;
    this.HeadedTable1.Name = "HeadedTable1";
    this.HeadedTable1.Size = new System.Drawing.Size(676, 206);
    
    this.HeadedTable1.TabIndex = 1;
    this.HeadedTable1.title = "";
    //
    //TableTools1
    //
    this.TableTools1.ButtonSize = new System.Drawing.Size(22, 22);
    this.TableTools1.Cursor = System.Windows.Forms.Cursors.IBeam;
    this.TableTools1.Divider = false;
    this.TableTools1.Dock = System.Windows.Forms.DockStyle.None;
    this.TableTools1.DropDownArrows = true;
    this.TableTools1.Location = new System.Drawing.Point(12, 14);
    this.TableTools1.Name = "TableTools1";
    this.TableTools1.ShowToolTips = true;
    this.TableTools1.Size = new System.Drawing.Size(28, 169);
    this.TableTools1.TabIndex = 0;
    //
    //WKette
    //
    this.AutoScroll = true;
    this.Controls.AddRange(new System.Windows.Forms.Control[] {this.GroupBox1});
    this.Name = "WKette";
    this.Size = new System.Drawing.Size(750, 244);
    this.GroupBox1.ResumeLayout(false);
    this.ResumeLayout(false);

  }
    
}
}
