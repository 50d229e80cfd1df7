' Application print manager, as the C# copy in 064_Evdavik (BasicApp/PrintManager.cs, out of the
' framework build because it reads NavBase.Program, which is built here).
Imports System.Drawing.Printing
Imports Evdavik.Nodes
Imports Evdavik.Render

Public Class PrintManager
    Inherits Evdavik.Render.PrintManager

    Protected Overrides Sub prepareprintdocument(ByVal pd As HeadedPrintDocument)
        Central.Instance.Get(NavBase.Program.ProgramKey).prepareprintdocument(pd)
    End Sub

    ''' <summary>
    ''' Nothing when there is no current node or it gives no print document; otherwise the document
    ''' with header/footer, date property ("&amp;l") and printer settings.
    ''' </summary>
    Protected Overrides Function prepareprinting() As PrintDocument
        Dim cf As FormNode = Central.Instance.Get(NavBase.Program.ProgramKey).CurrentNode
        Dim pd As HeadedPrintDocument = Nothing
        If cf IsNot Nothing Then
            cf.Save()
            Dim numpages As Integer = 1
            pd = cf.createprintdoc(pagesettings, numpages)
            If pd Is Nothing Then Return Nothing
            pd.HeaderFooter = printoptions
            Dim fi = NavBase.Program.CurrentDocumentInformation.CurrentFileInfo
            pd.SetProp("&l", If(fi IsNot Nothing, fi.LastAccessTime, DateTime.Now).ToShortDateString())
            prepareprintdocument(pd)
            If pagesettings IsNot Nothing Then pd.DefaultPageSettings = pagesettings
            pd.DocumentName = NavBase.Program.CurrentDocumentName
            printersettings.MinimumPage = 1
            printersettings.MaximumPage = numpages
            printersettings.FromPage = printersettings.MinimumPage
            printersettings.ToPage = printersettings.MaximumPage
            printersettings.PrintRange = PrintRange.AllPages
            pd.PrinterSettings = printersettings
            pd.DefaultPageSettings.PrinterSettings = printersettings
        End If
        Return pd
    End Function
End Class
