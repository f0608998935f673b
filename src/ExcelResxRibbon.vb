' Loads a family of .resx resource files that share one base name into a single Excel worksheet,
' and writes them back out. Opening finds or creates a sheet named after the base name. It reads
' the neutral file and then each culture file from the same folder into successive columns, with
' keys in column A. One key-to-row map keeps each key on the same row across files. Saving takes
' the active sheet and writes each column from B to the last used column as one file, named from
' its row-1 caption. Both buttons show exceptions in an error window.
Imports Microsoft.Office.Tools.Ribbon
Imports System.IO
Imports System.Resources
Imports System.Text.RegularExpressions
Imports System.Collections.Generic
Imports Excel = Microsoft.Office.Interop.Excel


Partial Public Class ExcelResxRibbon

    ''' <summary>
    ''' Matches a base name without any dot followed by ".resx", so "Strings.resx" gives basename
    ''' "Strings" while names with more dots fall through to the culture pattern.
    ''' </summary>
    Dim mRegExNeutralResx As New Regex("^(?<basename>[^\.]*)\.resx$", RegexOptions.IgnoreCase)
    ''' <summary>
    ''' The greedy basename takes everything up to the dot before the culture part, and the culture
    ''' may hold only letters and hyphens, so "Strings.de-DE.resx" gives basename "Strings" and
    ''' culture "de-DE"; a name with a single dot such as "Strings.resx" does not match.
    ''' </summary>
    Dim mRegExCultureResx As New Regex("(?<basename>.*)\.(?<culture>[a-z\-]*)\.resx$", RegexOptions.IgnoreCase)

    Private Sub ExcelResxRibbon_Load(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonUIEventArgs) Handles MyClass.Load

    End Sub

    ''' <summary>
    ''' CheckFileExists makes the dialog reject names that do not exist; cancelling leaves sFileName
    ''' as Nothing, so nothing is read.
    ''' </summary>
    Private Sub btOpenResxFile_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btOpenResxFile.Click
        Try
            Dim openFileDialog As New OpenFileDialog
            Dim sFileName As String = Nothing

            With openFileDialog
                .DefaultExt = "resx"
                .Filter = "ResX resource files (*.resx)|*.resx|All Files (*.*)|*.*"
                .CheckFileExists = True
                If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                    sFileName = .FileName
                End If
            End With

            If Not String.IsNullOrEmpty(sFileName) Then
                ReadResxAllCulturesInNewWorksheet(sFileName)
            End If

        Catch ex As Exception
            ' Create error window 
            Dim ErrWin As New frmError
            ' The error window is disposed in Finally even when ShowError itself throws.
            Try
                ErrWin.ShowError(ex, "Unhandled error")
            Finally
                If ErrWin IsNot Nothing Then
                    ErrWin.Dispose()
                End If
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' A cancelled dialog leaves sFileName as Nothing, so nothing is saved.
    ''' </summary>
    Private Sub btSaveResxFile_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btSaveResxFile.Click
        Try
            Dim saveFileDialog As New SaveFileDialog
            Dim sFileName As String = Nothing

            With saveFileDialog
                .DefaultExt = "resx"
                .Filter = "ResX resource files (*.resx)|*.resx|All Files (*.*)|*.*"
                If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                    sFileName = .FileName
                End If
            End With

            If Not String.IsNullOrEmpty(sFileName) Then
                SaveResxAllCulturesCurrentWorksheet(sFileName)
            End If

        Catch ex As Exception
            ' Create error window 
            Dim ErrWin As New frmError
            Try
                ErrWin.ShowError(ex, "Unhandled error")
            Finally
                If ErrWin IsNot Nothing Then
                    ErrWin.Dispose()
                End If
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Either a neutral or a culture file may be chosen; both lead to the same base name and so to
    ''' the same sheet holding every culture.
    ''' </summary>
    Private Sub ReadResxAllCulturesInNewWorksheet(ByVal FileName As String)
        Dim ResxFile As String = Path.GetFileName(FileName)
        Dim ResxPath As String = Path.GetDirectoryName(FileName)
        Dim Match As Match
        Dim Group As Group
        Dim BaseName As String = Nothing
        Dim NeutralResxFileName As String = Nothing
        Dim LineMap As New Dictionary(Of String, Integer)

        Match = mRegExNeutralResx.Match(ResxFile)
        If Match.Success Then
            Group = Match.Groups("basename")
            BaseName = Group.Value
            NeutralResxFileName = FileName
        Else
            Match = mRegExCultureResx.Match(ResxFile)
            If Match.Success Then
                Group = Match.Groups("basename")
                BaseName = Group.Value
                ' The neutral path is rebuilt in the chosen file's folder, e.g.
                ' C:\res\Strings.de.resx gives C:\res\Strings.resx.
                NeutralResxFileName = String.Format("{0}\{1}.resx", ResxPath, BaseName)
            Else
                ' BaseName stays Nothing here, so the block below is skipped.
                MessageBox.Show("This is not a resx file", "ExcelResx", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        End If

        If BaseName IsNot Nothing Then
            Dim ResxWorkbook As Excel.Workbook = Globals.ThisAddIn.Application.ActiveWorkbook
            Dim ResxSheet As Excel.Worksheet = Nothing
            ' Row 1 holds captions and column 1 holds keys, so data starts at B2; both counters go
            ' ByRef to each file read and advance across files.
            Dim NextFreeRow As Integer = 2
            Dim NextFreeCol As Integer = 2
            Dim FileList As String()

            ' Sheet names are compared without regard to case; a reused sheet is written again
            ' from column B and row 2, because the counters and LineMap start fresh.
            For Each Sheet As Excel.Worksheet In ResxWorkbook.Sheets
                If StrComp(Sheet.Name, BaseName, vbTextCompare) = 0 Then
                    ResxSheet = Sheet
                    Exit For
                End If
            Next
            If ResxSheet Is Nothing Then
                ResxSheet = ResxWorkbook.Worksheets.Add()
                ResxSheet.Name = BaseName
            End If

            ' The neutral file is read first so that it always takes column B.
            If File.Exists(NeutralResxFileName) Then
                ReadSingleResxFileIntoWorksheet(NeutralResxFileName, ResxSheet, "Neutral", LineMap, NextFreeCol, NextFreeRow)
            End If

            ' Culture columns follow the order in which GetFiles returns the names, and only files
            ' whose base name equals BaseName, ignoring case, are read.
            FileList = Directory.GetFiles(ResxPath)
            For Each SingleResxFileName As String In FileList
                Dim SingleResxFile As String = Path.GetFileName(SingleResxFileName)
                Dim Culture As String
                Dim CultureGroup As Group

                Match = mRegExCultureResx.Match(SingleResxFile)
                If Match.Success Then
                    Group = Match.Groups("basename")
                    If String.Compare(Group.Value, BaseName, True) = 0 Then
                        CultureGroup = Match.Groups("culture")
                        Culture = CultureGroup.Value
                        ReadSingleResxFileIntoWorksheet(SingleResxFileName, ResxSheet, Culture, LineMap, NextFreeCol, NextFreeRow)
                    End If
                End If
            Next

        End If
    End Sub

    ''' <summary>
    ''' Fills one column, captioned in row 1, from one file. The shared LineMap puts a key on the
    ''' row it got from an earlier file and appends unseen keys at NextFreeRow. For example, neutral
    ''' keys A and B take rows 2 and 3; a culture file with B and C puts B on row 3 and adds C on
    ''' row 4.
    ''' </summary>
    Private Sub ReadSingleResxFileIntoWorksheet(ByVal FileName As String, ByVal ResxSheet As Excel.Worksheet, ByVal Caption As String, ByVal LineMap As Dictionary(Of String, Integer), ByRef NextFreeCol As Integer, ByRef NextFreeRow As Integer)
        Using Reader As IResourceReader = New ResXResourceReader(FileName)
            Dim ColNr As Integer
            If Reader IsNot Nothing Then
                ColNr = NextFreeCol
                NextFreeCol += 1
                ResxSheet.Cells(1, ColNr) = Caption
                For Each ResEntry As DictionaryEntry In Reader
                    Dim RowNr As Integer
                    ' Non-string resources such as images get no row and no cell.
                    If (ResEntry.Value IsNot Nothing) AndAlso (TypeOf ResEntry.Value Is String) Then
                        Dim ResKey As String = CType(ResEntry.Key, String)
                        If LineMap.ContainsKey(ResKey) Then
                            RowNr = LineMap(ResKey)
                        Else
                            RowNr = NextFreeRow
                            NextFreeRow += 1
                            LineMap.Add(ResKey, RowNr)
                            ' A key is written to column 1 only when it is first seen. The leading
                            ' apostrophe keeps keys and values as text, so Excel does not turn "007"
                            ' into the number 7.
                            ResxSheet.Cells(RowNr, 1) = "'" & ResKey
                        End If
                        ' The apostrophe keeps the value as text, as with the key.
                        ResxSheet.Cells(RowNr, ColNr) = "'" & ResEntry.Value
                    End If
                Next
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Only the base name of the chosen file is used; any culture part in it is ignored, because
    ''' each column supplies its own culture.
    ''' </summary>
    Private Sub SaveResxAllCulturesCurrentWorksheet(ByVal FileName As String)
        Dim ResxFile As String = Path.GetFileName(FileName)
        Dim ResxPath As String = Path.GetDirectoryName(FileName)
        Dim Match As Match
        Dim Group As Group
        Dim BaseName As String = Nothing

        Match = mRegExNeutralResx.Match(ResxFile)
        If Match.Success Then
            Group = Match.Groups("basename")
            BaseName = Group.Value
        Else
            Match = mRegExCultureResx.Match(ResxFile)
            If Match.Success Then
                Group = Match.Groups("basename")
                BaseName = Group.Value
            Else
                MessageBox.Show("This is not a resx file", "ExcelResx", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        End If

        If BaseName IsNot Nothing Then
            Dim ResxWorkbook As Excel.Workbook = Globals.ThisAddIn.Application.ActiveWorkbook
            Dim LastCol As Integer
            Dim ResxSheet As Excel.Worksheet = ResxWorkbook.ActiveSheet

            LastCol = LastColumn(ResxSheet)

            ' Column 1 holds keys and is skipped; on an empty sheet LastColumn gives 0 and the
            ' loop does not run.
            For Col As Integer = 2 To LastCol
                SaveSingleResxFileFromWorksheet(ResxPath, BaseName, ResxSheet, Col)
            Next

        End If
    End Sub

    Private Sub SaveSingleResxFileFromWorksheet(ByVal ResxPath As String, ByVal BaseName As String, ByVal ResxSheet As Excel.Worksheet, ByVal Col As Integer)
        ' Text is the displayed cell text and leaves out the leading apostrophe added on reading.
        ' A "Neutral" caption in any case gives BaseName.resx, and any other caption, e.g. "fr",
        ' gives Strings.fr.resx.
        Dim Caption As String = ResxSheet.Cells(1, Col).Text
        Dim LastRowNr As Integer = LastRow(ResxSheet)
        Dim SingleResxFileName As String
        Dim Key As String
        Dim Value As String

        If String.Compare(Caption, "Neutral", True) = 0 Then
            SingleResxFileName = String.Format("{0}\{1}.resx", ResxPath, BaseName)
        Else
            SingleResxFileName = String.Format("{0}\{1}.{2}.resx", ResxPath, BaseName, Caption)
        End If

        ' Each file is rewritten from the sheet alone. Rows with an empty key or value are left
        ' out, so a key not translated in a column is absent from that file.
        Using ResxWriter As New ResXResourceWriter(SingleResxFileName)
            For RowNr As Integer = 2 To LastRowNr
                Key = ResxSheet.Cells(RowNr, 1).Text
                Value = ResxSheet.Cells(RowNr, Col).Text
                If (Not String.IsNullOrEmpty(Key)) AndAlso (Not String.IsNullOrEmpty(Value)) Then
                    ResxWriter.AddResource(Key, Value)
                End If
            Next
            ' Generate writes the collected resources to the file before the writer is closed.
            ResxWriter.Generate()
            ResxWriter.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Finds the last used row on the given worksheet.
    ''' </summary>
    Friend Function LastRow(ByVal Sheet As Excel.Worksheet) As Integer
        ' Searching backwards for "*" from A1 wraps to the end of the sheet, so the first hit lies
        ' in the last row holding a value. On an empty sheet Find returns Nothing, reading Row
        ' throws, and the result is 0.
        Try
            Return Sheet.Cells.Find("*", Sheet.Range("A1"), Excel.XlFindLookIn.xlValues, Excel.XlLookAt.xlPart, Excel.XlSearchOrder.xlByRows, Excel.XlSearchDirection.xlPrevious).Row
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Finds the last used column on the given worksheet.
    ''' </summary>
    Friend Function LastColumn(ByVal Sheet As Excel.Worksheet) As Integer
        Try
            ' Searching column by column, the first hit backwards from A1 is in the last used
            ' column; an empty sheet gives 0 in the same way as LastRow.
            Return Sheet.Cells.Find("*", Sheet.Range("A1"), Excel.XlFindLookIn.xlValues, Excel.XlLookAt.xlPart, Excel.XlSearchOrder.xlByColumns, Excel.XlSearchDirection.xlPrevious).Column
        Catch ex As Exception
            Return 0
        End Try
    End Function

End Class
