// TranslateMenu of the main window.
namespace Evdavik.BasicApp
{
	public partial class PagedFrameWindow
	{
		/// <summary>
		/// Virtual, so a derived window can add its own texts. It can run more than once, and each
		/// run overwrites every text it sets. What a key missing from the table yields depends on
		/// the registered ILocalizeString: LocalizedStrings may throw, return the key or call its
		/// custom action, and DesignTimeStrings returns the key.
		/// </summary>
		public virtual void TranslateMenu()
		{
		    // The translator is fetched on every call, so a culture change picks up the current
		    // one.
		    ILocalizeString Translator = Central.Instance.Get<ILocalizeString>(Sole.Translator);
		    
		    // Toolbar buttons take both tooltip and caption from keys, so renaming a key here
		    // needs the same change in the string tables.
		    FileNewTool.ToolTipText = Translator["FileNewButton.ToolTipText"];
		    FileOpenTool.ToolTipText = Translator["FileOpenButton.ToolTipText"];
		    FileSaveTool.ToolTipText = Translator["FileSaveButton.ToolTipText"];
		    PrintTool.ToolTipText = Translator["FilePrintButton.ToolTipText"];
		    FileNewTool.Text = Translator["FileNewButton.Text"];
		    FileOpenTool.Text = Translator["FileOpenButton.Text"];
		    FileSaveTool.Text = Translator["FileSaveButton.Text"];
		    PrintTool.Text = Translator["FilePrintButton.Text"];
		    RefreshTool.Text = Translator["Refresh.Text"];
		    PrintPreviewTool.Text = Translator["PrintPreview.Text"];
		    BackwardTool.Text = Translator["Backward.Text"];
		    ForwardTool.Text = Translator["Forward.Text"];
		    PrintTool.ToolTipText = Translator["FilePrintButton.ToolTipText"];
		    RefreshTool.ToolTipText = Translator["Refresh.ToolTipText"];
		    PrintPreviewTool.ToolTipText = Translator["PrintPreview.ToolTipText"];
		    BackwardTool.ToolTipText = Translator["Backward.ToolTipText"];
		    ForwardTool.ToolTipText = Translator["Forward.ToolTipText"];
		    FavouritesTool.ToolTipText = Translator["Favourites.ToolTipText"];
		    ExportExcelTool.ToolTipText = Translator["ExportExcel.ToolTipText"];
		    // The zoom drop-down is translated with the toolbar, so it keeps getting its texts
		    // even after the menu is replaced.
		    toolZoomMenu.ToolTipText = Translator["ZoomMenu.ToolTipText"];
		    FavouritesTool.Text=Translator["Favourites.Text"];
		    ExportExcelTool.Text=Translator["ExportExcel.Text"];
		    toolZoomMenu.Text = Translator["ZoomMenu.Text"];
		    // A replaced menu no longer holds the designer's menu items, so only the toolbar is
		    // translated after ReplaceMenu.
		    if (m_Replaced)
		        return;

		    // Items of the designer's menu get only a caption, and their keys differ from the
		    // toolbar's, for example FileNew.Text against FileNewButton.Text.
		    HelpContents.Text = Translator["HelpContents.Text"];
		    HelpIndex.Text = Translator["HelpIndex.Text"];
		    HelpSearch.Text = Translator["HelpSearch.Text"];
		    FileNewMenu.Text = Translator["FileNew.Text"];
		    FileOpenMenu.Text = Translator["FileOpen.Text"];
		    FileSaveMenu.Text = Translator["FileSave.Text"];
		    FileSaveAsMenu.Text = Translator["FileSaveAs.Text"];
		    AboutMenu.Text = Translator["HelpAbout.Text"];
		    EditCopy.Text = Translator["BearbeitenKopieren.Text"];
		    EditOptions.Text = Translator["BearbeitenOptions.Text"];
		}
	}
}
