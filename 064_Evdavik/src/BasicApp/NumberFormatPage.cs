/*
 * Edits number formats: choosing an entry in ListBox1 first writes the edits for the entry shown
 * before back into it, then loads the chosen entry from nf into the currency text box, digits box
 * and exponent list. OptionsPageManager keeps page definitions by name, builds a modal options
 * dialog from a requested set of names, and raises OptionsOK or OptionsCancel depending on how the
 * dialog closes.
 */
using teldarel.common;
using System;
using System.Collections.Generic;
using Evdavik.Documents;
using System.Windows.Forms;
using Evdavik.BasicApp;

namespace Evdavik.BasicApp
{
  public partial class NumberFormatPage : UserControl
  {
    private teldarel.common.NumberFormats nf;
    private teldarel.common.currency m_current;
    private string m_thousand;
    private string m_million;

    /// <summary>
    /// Copies values back only from enabled controls, so disabled fields keep what was loaded.
    /// Exponent index 1 gives 3 with m_thousand as suffix, index 2 gives 6 with m_million, and any
    /// other index, including -1 for no selection, gives 0 with empty text.
    /// </summary>
    protected void GetCurrency()
    {
      if ( CurrencyText.Enabled )
        m_current.text = CurrencyText.Text;
      if ( Digits.Enabled )
      {
        int i;
        Digits.GetIntValue( out i );
        m_current.digits = i;
      }
      if ( ExponentBox.Enabled )
      {
        switch ( ExponentBox.SelectedIndex )
        {
          case 1:
            m_current.exponent = 3;
            m_current.exponenttext = m_thousand;
            break;
          case 2:
            m_current.exponent = 6;
            m_current.exponenttext = m_million;
            break;
          default:
            m_current.exponent = 0;
            m_current.exponenttext = string.Empty;
            break;
        }
      }
    }
    protected void SetCurreny( currency currency )
    {
      m_current = currency;
      CurrencyText.Text = m_current.text;
      Digits.SetIntValue( m_current.digits );
      // Reverses the mapping in GetCurrency: exponent 6 selects index 2, and any value other than
      // 3 or 6 falls back to index 0.
      ExponentBox.SelectedIndex =
         m_current.exponent == 3 ?
           1 :
           m_current.exponent == 6 ?
             2 :
             0;
      // Currency text and exponent are editable only for the entry named "currency"; the digits
      // box stays editable for every entry.
      ExponentBox.Enabled =
      CurrencyText.Enabled = ( m_current.name == "currency" );
    }

    private void ListBox1_SelectedIndexChanged( object sender, EventArgs e )
    {
      // On the first selection nothing has been loaded yet, so there is nothing to save.
      if ( m_current != null )
        GetCurrency();
      SetCurreny( nf.Formats[ ListBox1.SelectedIndex ] );
    }
    public void OnApply( bool bOK )
    {
      // Flushes the shown entry's edits whatever bOK is.
      GetCurrency();
    }
  }
  public class OptionsPageManager
  {
    // settings
    private readonly System.Collections.Generic.Dictionary<string,OptionsPageDefinition> m_pages;

    public delegate void AddOptionsEventHandler( System.Windows.Forms.TabControl tc, IFormOptions form );
    public event AddOptionsEventHandler AddOptions;

    public delegate void OptionsHelpEventHandler( System.Windows.Forms.TabPage t );
    public event OptionsHelpEventHandler OptionsHelp;

    public delegate void OptionsOKEventHandler();
    public event OptionsOKEventHandler OptionsOK;

    public delegate void OptionsCancelEventHandler();
    public event OptionsCancelEventHandler OptionsCancel;

    public OptionsPageManager()
    {
      // Names are matched ignoring case, so adding "General" and then "general" makes Add throw on
      // the duplicate key.
      m_pages = new Dictionary<string, OptionsPageDefinition>( StringComparer.InvariantCultureIgnoreCase );
    }
    public void AddPage( OptionsPageDefinition opd )
    {
      m_pages.Add( opd.name, opd );
    }

    public void CmdOptionsSelectedPages( IDocument doc, IEnumerable<string> pages )
    {
      // anzeigen, falls document nicht gültig(=null) wird von den einzelnen Seiten behandelt
      FormOptions fopt = new FormOptions( doc );
      if ( pages != null )
      {
        OptionsPageDefinition opd = null;
        List<IOptionsCreator> poc = new List<IOptionsCreator>();
        // Unknown names are skipped. Pages follow the order of the sequence, and each creator
        // receives the list of creators built before it.
        foreach ( var n in pages )
          if ( m_pages.TryGetValue( n, out opd ) )
          {
            IOptionsCreator oc = opd.CreateOptionsCreator( doc, poc );
            poc.Add( oc );
            fopt.AddPage( oc );
          }
      }
      fopt.HelpClicked += new HelpClickedHandler( OnOptionsHelp );
      // Any result other than OK, including closing the window, raises OptionsCancel.
      if ( fopt.ShowDialog() == DialogResult.OK )
      {
        if ( OptionsOK != null )
          OptionsOK();
      }
      else
      {
        if ( OptionsCancel != null )
          OptionsCancel();
      }
      fopt.Dispose();
    }
    public void OnAddOptions( System.Windows.Forms.TabControl tc, IFormOptions form )
    {
      if ( AddOptions != null )
        AddOptions( tc, form );
    }
    protected void OnOptionsHelp( System.Windows.Forms.TabPage t )
    {
      if ( OptionsHelp != null )
        OptionsHelp( t );
    }
  }
}
