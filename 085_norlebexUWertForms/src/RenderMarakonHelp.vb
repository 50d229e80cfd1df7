' Builds a two-column table that pairs each field label with its translated help text. The table
' is rendered once to measure the label column, then rendered again with fixed column widths.
Imports Evdavik.Render.TableRenderInfo
Imports Evdavik.Render
Imports Evdavik.Elements.Table
Imports Evdavik.Services
Imports Evdavik

Public Class RenderMarakonHelp
    Inherits TableRenderInfo
    Public Shared fields() As String = New String() {"Feld A", "Feld B", "Feld C", "Feld D", "Feld E", "Feld F", "Feld G"}
    ''' <summary>
    ''' The shared initializer runs once, so the translations are resolved on first use of the
    ''' class. Each entry joins one to three translation parts. It must keep the same count and
    ''' order as fields, because the loop indexes both arrays with the same i.
    ''' </summary>
    Public Shared helps() As String = New String() {
    _CentralServices.Translator(Central.Instance)("VC.FeldA_Text_1") & _CentralServices.Translator(Central.Instance)("VC.FeldA_Text_2"),
    _CentralServices.Translator(Central.Instance)("VC.FeldB_Text_1") & _CentralServices.Translator(Central.Instance)("VC.FeldB_Text_2"),
    _CentralServices.Translator(Central.Instance)("VC.FeldC_Text_1") & _CentralServices.Translator(Central.Instance)("VC.FeldC_Text_2"),
    _CentralServices.Translator(Central.Instance)("VC.FeldD_Text_1") & _CentralServices.Translator(Central.Instance)("VC.FeldD_Text_2"),
    _CentralServices.Translator(Central.Instance)("VC.FeldE_Text_1") & _CentralServices.Translator(Central.Instance)("VC.FeldE_Text_2") & _CentralServices.Translator(Central.Instance)("VC.FeldE_Text_3"),
    _CentralServices.Translator(Central.Instance)("VC.FeldF_Text_1"),
    _CentralServices.Translator(Central.Instance)("VC.FeldG_Text_1")
    }


    Public Overrides Sub RenderTable(r As RenderLayoutArgs)

        ' A new TableDef is created on each call, so repeated renders start with no rows.
        table = New TableDef
        Dim i As Integer
        For i = 0 To fields.Length - 1
            Dim tr As TableRow = table.AddRow
            tr.AddCell(fields(i), False)
            tr.AddCell(helps(i).Trim, False)
        Next


        table.CellPadding = 2
        table.Render(r.g)
        ' The first Render fills realwidth. The label column is pinned to that width and the help
        ' column gets the remaining page width, so together they span the page.
        table.Columns(0).fixedwidth = table.Columns(0).realwidth
        table.Columns(1).fixedwidth = CInt(r.pagewidth - table.Columns(0).realwidth)
        table.Render(r.g)
    End Sub
End Class
