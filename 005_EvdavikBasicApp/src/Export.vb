' Exports the current node's content either to Excel or to Word, showing a wait cursor while it
' works. Both commands pass any exception to the central error handler and restore the cursor in
' Finally. The Excel export writes the selected table if there is one, otherwise every table of
' the node that has rows. The Word export builds a tree report, lays it out against the main
' window's Graphics and hands it to DocxCreator.
Imports Commands
Imports NavBase
Imports Evdavik.Nodes
Imports Evdavik.BaseData
Imports Evdavik.Render
Imports Evdavik.Elements
Imports Evdavik.Elements.Table

Public Class Export

    Public Sub New(program As NavBase.Program)
        Me.m_program = program
    End Sub
    Dim m_program As NavBase.Program

    Public Sub CmdExcelExport()
        ' The document comes from the shared CurrentDocument, while the node comes from this
        ' instance's program.
        Dim doc = NavBase.Program.CurrentDocument
        Try
            m_program.BeginWaitCursor()
            Dim fnode = m_program.CurrentNode
            If fnode IsNot Nothing Then
                Using gr = NavBase.Program.MainWindow.CreateGraphics
                    If fnode.IsTableSelected Then
                        excelexport.ExportTable(gr, fnode.GetSelectedTable, doc)
                    Else
                        Dim tris = fnode.GetTables()
                        If tris.Length > 0 Then
                            ' info holds the first table's export result so that later tables go
                            ' into the same export through the overload that takes it.
                            Dim info As excelexport.ExportInfo = Nothing
                            If tris(0).GetTable.rows.Count > 0 Then
                                info = excelexport.ExportTable(gr, tris(0).GetTable, doc)
                            End If
                            ' Tables from index 1 on are appended to the first one's export;
                            ' tables with no rows are skipped.
                            For i = 1 To tris.Length - 1
                                If tris(i).GetTable.rows.Count > 0 Then
                                    excelexport.ExportTable(info, gr, tris(i).GetTable, doc)
                                End If
                            Next
                        End If
                    End If
                End Using
            End If
        Catch ex As Exception
            Central.Instance.Get(Of IErrorHandler)(Sole.ErrorHandler).ReportError(ex)
        Finally
            m_program.EndWaitCursor()
        End Try

    End Sub

    Public Sub CmdWordExport()
        Try
            m_program.BeginWaitCursor()
            Dim fnode = m_program.CurrentNode
            If fnode IsNot Nothing Then
                Dim ca = New ParagraphCreationArguments(True, fnode.Document)
                Dim r = fnode.GetTreeReport(ca)
                r.SetDocument(fnode.Document)
                r.SetData()
                Using g = NavBase.Program.MainWindow.CreateGraphics
                    Dim a = New RenderLayoutArgs(g, 600, 2000, 0, False, False)

                    ' Every statement is rendered before DocxCreator reads the report, and the
                    ' Graphics is disposed as soon as layout is done.
                    For Each s In r.Statements
                        s.render(a)
                    Next
                End Using

                Dim word = New DocxCreator(r)
                ' The document is only created and shown when NewFile returns True.
                If word.NewFile() Then
                    word.CreateDocument()
                    word.ShowDocx()
                End If
            End If
        Catch ex As Exception
            Central.Instance.Get(Of IErrorHandler)(Sole.ErrorHandler).ReportError(ex)
        Finally
            m_program.EndWaitCursor()
        End Try

    End Sub
End Class
