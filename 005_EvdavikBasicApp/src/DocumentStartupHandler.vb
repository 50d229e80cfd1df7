Imports System.IO
Imports System.Text.RegularExpressions
Imports Evdavik
Imports Evdavik.Basics
Imports Evdavik.Central

''' <summary>
''' Handles the opening of files on startup.
''' </summary>
''' <remarks>
''' Ideally should be a class. But there's not enough state, used to be in BasicBindCapabilities
''' So everything takes care via parameters. 
''' </remarks>
Friend Module DocumentStartupHandler
    ''' <summary>
    ''' OnStartup 0 opens nothing, 1 the last file, 2 the template; any other value never calls
    ''' fileOpen. Passing Nothing twice means open no document.
    ''' </summary>
    Public Sub ProcessStartup(options As FileHandlingOptions, recentFiles As RecentFileList, fileOpen As Action(Of FileInfo, FileInfo))
        Select Case options.OnStartup
            Case 0 'no action
                fileOpen(Nothing, Nothing)
            Case 1
                HandleOpenLastFile(options, recentFiles, fileOpen)
            Case 2 ' template
                HandleOpenTemplateFile(options, fileOpen)
        End Select
    End Sub

    Private Sub HandleOpenLastFile(options As FileHandlingOptions, recentFiles As RecentFileList, fileOpen As Action(Of FileInfo, FileInfo))
        If recentFiles.MostRecent Is Nothing Then
            fileOpen(Nothing, Nothing)
            Return
        End If

        Dim origin = recentFiles.MostRecent
        If Not File.Exists(origin) Then
            fileOpen(Nothing, Nothing)
            Return
        End If

        Dim actual = GenerateFilePath(origin, options)         'Applies umbenennen. Muss eigentlich nur beim erstenmal getan werden, beim Oeffnen gerade vor dem Dialog. Nicht aber bei jedem Save.
        fileOpen(New FileInfo(origin), New FileInfo(actual))
    End Sub

    Private Sub HandleOpenTemplateFile(options As FileHandlingOptions, fileOpen As Action(Of FileInfo, FileInfo))
        Dim origin = options.OpenTemplateFile

        If Not File.Exists(origin) Then
            fileOpen(Nothing, Nothing)
            Return
        End If

        Dim actual = GenerateFilePath(origin, options)
        fileOpen(New FileInfo(origin), New FileInfo(actual))
    End Sub

    Private Function IsValidLocation(location As String) As Boolean
        Return Not String.IsNullOrEmpty(location) AndAlso Directory.Exists(location)
    End Function

    ''' <summary>
    ''' Returns the path to work on. When GetLocation gives an empty string, no copy is made and the
    ''' renamed path in the original folder may not exist. Otherwise the original is copied over any
    ''' other existing file; a failed copy is reported and the path is still returned.
    ''' </summary>
    Private Function GenerateFilePath(originalFilePath As String, options As FileHandlingOptions) As String
        Dim originalFileName = Path.GetFileName(originalFilePath)

        Dim actualFileName = AdjustFileName(originalFileName, options.OpenCopyNamingSchema)
        Dim location = GetLocation(originalFilePath, options)
        If String.IsNullOrEmpty(location) Then Return Path.Combine(Path.GetDirectoryName(originalFilePath), actualFileName)

        Dim actualFile = HandleExistingFile(actualFileName, location, options.OpenCopySaveOverwrite)
        Dim actualPath = Path.Combine(location, actualFile)

        Try
            If Not String.Equals(Path.GetFullPath(originalFilePath), Path.GetFullPath(actualPath), StringComparison.OrdinalIgnoreCase) Then
                File.Copy(originalFilePath, actualPath, True)
            End If
        Catch ex As Exception
            Instance.Get(Sole.ErrorHandler).ReportError(New LocalUserUIException(ex))
        End Try

        Return actualPath
    End Function

    Private Function AdjustFileName(originalFileName As String, namingSchema As Integer) As String
        Select Case namingSchema
            Case 0
                Return originalFileName

            Case 1
                Return "Kopie von " + originalFileName

            Case 2
                ' With "a.txt" this gives "a_yyyy_MM_dd_HH_mm.txt", filled from the local time.
                Return AppendToFileName(originalFileName, "_" + DateTime.Now.ToString("yyyy_MM_dd_HH_mm"))

            Case Else
                Return originalFileName
        End Select
    End Function

    ''' <summary>
    ''' Overwrite 1 keeps the name if it is free, else takes the highest "(n)" among files named
    ''' base name, "(n)" and extension and adds one: with "a(1).txt", "a(3).txt" and "aX(5).txt"
    ''' present it gives "a(4).txt".
    ''' A number beyond Int32 range makes Parse throw.
    ''' </summary>
    Private Function HandleExistingFile(originalFileName As String, location As String, overwrite As Integer) As String
        Select Case overwrite
            Case 0 'wird überschrieben
                Return originalFileName

            Case 1
                Dim testPath = Path.Combine(location, originalFileName)
                If Not File.Exists(testPath) Then Return originalFileName

                Dim maxValue = 0
                Dim maxMatch As Match = Nothing
                Dim maxPath As String = Nothing
                For Each maybeExisting In Directory.EnumerateFiles(location, AppendToFileName(originalFileName, "*"), SearchOption.TopDirectoryOnly)
                    Dim match = Regex.Match(maybeExisting, "(?:^|[\\/])" + Regex.Escape(Path.GetFileNameWithoutExtension(originalFileName)) + "\((\d+)\)" + Regex.Escape(Path.GetExtension(originalFileName)) + "$", RegexOptions.IgnoreCase)
                    If Not match.Success Then Continue For
                    Dim current = Int32.Parse(match.Groups(1).Value)
                    If current <= maxValue Then Continue For
                    maxValue = current
                    maxMatch = match
                    maxPath = maybeExisting
                Next
                ' Only the plain name exists, so "a.txt" becomes "a(1).txt".
                If maxValue = 0 Then Return AppendToFileName(originalFileName, "(1)")
                ' maxPath is the full path from EnumerateFiles, so this returns a full path, which
                ' Path.Combine keeps as is because it is rooted.
                Return ReplaceInFileName(maxPath, (maxValue + 1).ToString, maxMatch.Groups(1).Index, maxMatch.Groups(1).Length)

            Case Else
                Return originalFileName
        End Select
    End Function

    ''' <summary>
    ''' An empty result means no working copy is placed; an invalid chosen folder is treated like
    ''' mode 0.
    ''' </summary>
    Private Function GetLocation(originalFilePath As String, options As FileHandlingOptions) As String
        Select Case options.OpenCopySaveMode
            Case 0
                Return String.Empty

            Case 1
                Return Path.GetDirectoryName(originalFilePath)

            Case 2
                If Not IsValidLocation(options.OpenCopySaveLocation) Then
                    Return String.Empty
                End If
                Return options.OpenCopySaveLocation

            Case Else
                Return String.Empty
        End Select
    End Function

    Private Function AppendToFileName(fileName As String, value As String) As String
        Return Path.GetFileNameWithoutExtension(fileName) + value + Path.GetExtension(fileName)
    End Function

    Private Function ReplaceInFileName(fileName As String, value As String, startIndex As Integer, length As Integer) As String
        Return fileName.Remove(startIndex, length).Insert(startIndex, value)
    End Function
End Module
