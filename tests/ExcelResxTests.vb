''' <summary>
''' The add-in runs as the Excel window (stubs/) starts it, without showing the window. The
''' open and save routines are reached by reflection, past their file dialogs.
''' </summary>
Public Class ExcelResxTests

    Private Shared Function StartExcel() As ExcelWindow
        ' Each call builds a new window and add-in from the assembly holding ThisAddIn, so Globals
        ' then points at the newest.
        Return New ExcelWindow(GetType(ThisAddIn).Assembly.Location)
    End Function

    Private Shared Sub Invoke(ByVal Routine As String, ByVal FileName As String)
        ' Calls a private routine by name on the newest window's ribbon with the file name a
        ' dialog would give; failures arrive wrapped in TargetInvocationException.
        GetType(ExcelResxRibbon).GetMethod(Routine, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Globals.Ribbons.ExcelResxRibbon, {FileName})
    End Sub

    Private Shared Function NewFolder() As String
        ' A random folder under the temp path, so each test starts from an empty folder.
        Return Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
    End Function

    Private Shared Sub WriteResx(ByVal FileName As String, ByVal ParamArray Entries As Object())
        Using Writer As New ResXResourceWriter(FileName)
            ' Entries alternate name and value: index 0 with 1, 2 with 3; values keep their type,
            ' so 5 is written as an Integer.
            For I As Integer = 0 To Entries.Length - 1 Step 2
                Writer.AddResource(CStr(Entries(I)), Entries(I + 1))
            Next
        End Using
    End Sub

    Private Shared Function ReadResx(ByVal FileName As String) As IEnumerable(Of String)
        Using Reader As New ResXResourceReader(FileName)
            ' Sorted "key=value" lines make the asserts independent of file order; ToList runs
            ' before the reader is disposed at End Using.
            Return Reader.Cast(Of DictionaryEntry).Select(Function(Entry) $"{Entry.Key}={Entry.Value}").OrderBy(Function(Text) Text).ToList()
        End Using
    End Function

    ''' <summary>Runs Show and returns the first modal window that it opens, after closing it.</summary>
    Private Shared Function ShownWindow(ByVal Show As Action) As Form
        Dim Shown As Form = Nothing
        ' A Windows Forms timer ticks on this thread while the ShowDialog inside Show runs its
        ' message loop; closing the form found ends ShowDialog and lets Show return.
        Using Timer As New Timer With {.Interval = 100, .Enabled = True}
            AddHandler Timer.Tick, Sub()
                                       ' Excel windows here are never shown, so they are not among
                                       ' OpenForms.
                                       Shown = System.Windows.Forms.Application.OpenForms.Cast(Of Form).LastOrDefault()
                                       If Shown Is Nothing Then Return
                                       Timer.Stop()
                                       Shown.Close()
                                   End Sub
            Show()
        End Using
        Return Shown
    End Function

    <Fact>
    Public Sub ExcelLoadsTheAddInWithItsRibbon()
        Dim Window As ExcelWindow = StartExcel()
        Dim Ribbon = Assert.Single(Window.Ribbons)
        Dim Tab = Assert.Single(Ribbon.Tabs)
        Dim Group = Assert.Single(Tab.Groups)

        Assert.Same(Window.Application, Globals.ThisAddIn.Application)
        Assert.Same(Globals.Ribbons.ExcelResxRibbon, Ribbon)
        Assert.Equal("TabAddIns", Tab.Label)
        Assert.Equal("Single resx file", Group.Label)
        Assert.Equal({"Open resx file", "Save resx file"}, Group.Items.Select(Function(Button) Button.Label))
        Assert.All(Group.Items, Sub(Button) Assert.NotNull(Button.Image))
    End Sub

    <Fact>
    Public Sub OpenReadsTheNeutralAndEveryCultureFileIntoOneSheet()
        Dim Folder As String = NewFolder()
        Dim Workbook = StartExcel().Application.ActiveWorkbook
        ' Count is an Integer resource and the expected columns hold no row for it; Other.resx has
        ' another base name and must not appear.
        WriteResx(Path.Combine(Folder, "Strings.resx"), "Hello", "Hello", "Count", 5, "Bye", "Bye", "Yes", "Yes")
        WriteResx(Path.Combine(Folder, "Strings.de.resx"), "Bye", "Tschuess", "0815", "007", "Hello", "Hallo")
        WriteResx(Path.Combine(Folder, "Strings.fr.resx"), "Yes", "Oui")
        WriteResx(Path.Combine(Folder, "Other.resx"), "Other", "Other")

        ' A culture file gives the base name; opening again reuses the sheet.
        Invoke("ReadResxAllCulturesInNewWorksheet", Path.Combine(Folder, "Strings.de.resx"))
        Invoke("ReadResxAllCulturesInNewWorksheet", Path.Combine(Folder, "Strings.de.resx"))

        Assert.Equal({"Sheet1", "Strings"}, Workbook.Sheets.Select(Function(Added) Added.Name))
        Dim Sheet = Workbook.Sheets(1)
        ' Rows 1 to 6 joined by "|": column 1 gives "|Hello|Bye|Yes|0815|", a blank header, four
        ' keys, an empty row 6.
        Dim Column = Function(Col As Integer) String.Join("|", Enumerable.Range(1, 6).Select(Function(Row) Sheet.Cells(Row, Col).Text))
        ' A key or value that reads as a number stays text.
        Assert.Equal("|Hello|Bye|Yes|0815|", Column(1))
        Assert.Equal("Neutral|Hello|Bye|Yes||", Column(2))
        ' The culture files come in the folder's order.
        Assert.Equal({"|||||", "de|Hallo|Tschuess||007|", "fr|||Oui||"}, Enumerable.Range(3, 3).Select(Column).OrderBy(Function(Text) Text))
    End Sub

    <Fact>
    Public Sub SaveWritesEachColumnAsAResxFile()
        Dim Folder As String = NewFolder()
        Dim Sheet = StartExcel().Application.ActiveWorkbook.ActiveSheet
        ' Row 1 names the columns; row 3 has no key and row 4 an empty de value, and the asserts
        ' expect both left out.
        Dim Cells = {{"", "Neutral", "de"}, {"Hello", "Hello", "Hallo"}, {"", "No key", "Kein Schluessel"}, {"Bye", "Bye", ""}}

        ' An empty sheet gives no file.
        Invoke("SaveResxAllCulturesCurrentWorksheet", Path.Combine(Folder, "Strings.resx"))
        Assert.Empty(Directory.GetFiles(Folder))

        For Row As Integer = 0 To 3
            For Col As Integer = 0 To 2
                Sheet.Cells(Row + 1, Col + 1) = Cells(Row, Col)
            Next
        Next
        ' Saving under a culture file's name takes only its folder and base name.
        Invoke("SaveResxAllCulturesCurrentWorksheet", Path.Combine(Folder, "Strings.fr.resx"))

        ' Only Strings.resx and Strings.de.resx: fr, the culture in the chosen name, gives no
        ' file.
        Assert.Equal(2, Directory.GetFiles(Folder).Length)
        Assert.Equal({"Bye=Bye", "Hello=Hello"}, ReadResx(Path.Combine(Folder, "Strings.resx")))
        Assert.Equal({"Hello=Hallo"}, ReadResx(Path.Combine(Folder, "Strings.de.resx")))
    End Sub

    <Fact>
    Public Sub ANameThatIsNoResxFileShowsTheWarning()
        Dim Workbook = StartExcel().Application.ActiveWorkbook

        For Each Routine As String In {"ReadResxAllCulturesInNewWorksheet", "SaveResxAllCulturesCurrentWorksheet"}
            ' A .txt name must bring up a window titled ExcelResx from either routine; ShownWindow
            ' closes it so the loop goes on.
            Assert.Equal("ExcelResx", ShownWindow(Sub() Invoke(Routine, Path.Combine(NewFolder(), "Strings.txt"))).Text)
        Next
        Assert.Single(Workbook.Sheets)
    End Sub

    <Fact>
    Public Sub ShowErrorShowsTheErrorInAModalWindow()
        Dim Shown As Form = ShownWindow(Sub() Call New frmError().ShowError(New IOException("Disk full"), "Unhandled error"))

        Assert.Equal("Unhandled error", Shown.Text)
        Assert.Contains("Disk full", Shown.Controls.OfType(Of TextBox)().Single().Text)
    End Sub

End Class
