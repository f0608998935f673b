' Stand-in for Excel itself, the host program, which cannot run here. It creates the Application
' with a new workbook, loads the add-in named on the command line as Excel does, shows the
' add-in's ribbons and the active sheet's cells, and lets the user edit them and choose the sheet.

Public Class ExcelWindow
    Inherits Form

    Public ReadOnly Application As New Excel.Application With {.ActiveWorkbook = New Excel.Workbook}
    Public ReadOnly Ribbons As OfficeRibbon()
    Private ReadOnly cbSheets As New ComboBox With {.Dock = DockStyle.Top, .DropDownStyle = ComboBoxStyle.DropDownList}
    Private ReadOnly gridCells As New DataGridView With {.Dock = DockStyle.Fill, .AllowUserToAddRows = False}

    <STAThread>
    Public Shared Sub Main(ByVal Args As String())
        System.Windows.Forms.Application.Run(New ExcelWindow(Args(0)))
    End Sub

    ''' <summary>
    ''' Creates the add-in's class with the Application, takes its ribbons and raises their Load.
    ''' </summary>
    Public Sub New(ByVal AddInFile As String)
        Dim AddInType As Type = Assembly.LoadFrom(AddInFile).GetTypes().First(Function(T) T.IsSubclassOf(GetType(Microsoft.Office.Tools.AddIn)))
        Dim AddIn As Microsoft.Office.Tools.AddIn = Activator.CreateInstance(AddInType, Application)
        Dim tabsRibbon As New TabControl With {.Dock = DockStyle.Top, .Height = 120}

        Text = "Excel"
        Size = New Size(900, 600)
        Controls.AddRange({gridCells, cbSheets, tabsRibbon})
        Ribbons = AddIn.CreateRibbonObjects()
        For Each Ribbon As OfficeRibbon In Ribbons
            For Each Tab As RibbonTab In Ribbon.Tabs
                Dim Page As New TabPage(Tab.Label)
                Dim Groups As New FlowLayoutPanel With {.Dock = DockStyle.Fill}
                For Each Group As RibbonGroup In Tab.Groups
                    Dim Box As New GroupBox With {.Text = Group.Label, .Width = 300, .Height = 85}
                    Dim Buttons As New FlowLayoutPanel With {.Dock = DockStyle.Fill}
                    For Each Item As RibbonButton In Group.Items
                        Dim Button As New Button With {.Text = Item.Label, .AutoSize = True, .TextImageRelation = TextImageRelation.ImageAboveText}
                        If Item.ShowImage Then Button.Image = Item.Image
                        AddHandler Button.Click, Sub()
                                                     Item.PerformClick()
                                                     ' The grid is redrawn only after a button click,
                                                     ' after a sheet choice and at start, unlike Excel,
                                                     ' which shows each change to a cell as it is made.
                                                     ShowActiveSheet()
                                                 End Sub
                        Buttons.Controls.Add(Button)
                    Next
                    Box.Controls.Add(Buttons)
                    Groups.Controls.Add(Box)
                Next
                Page.Controls.Add(Groups)
                tabsRibbon.TabPages.Add(Page)
            Next
            Ribbon.RaiseLoad()
        Next
        AddHandler cbSheets.SelectionChangeCommitted, Sub()
                                                          Application.ActiveWorkbook.ActiveSheet = Application.ActiveWorkbook.Sheets(cbSheets.SelectedIndex)
                                                          ShowActiveSheet()
                                                      End Sub
        AddHandler gridCells.CellEndEdit, Sub(sender, e) Application.ActiveWorkbook.ActiveSheet.Cells(e.RowIndex + 1, e.ColumnIndex + 1) = gridCells(e.ColumnIndex, e.RowIndex).Value
        ShowActiveSheet()
    End Sub

    ''' <summary>Lists the sheets and shows the active one's cells, with room to type beyond them.</summary>
    Private Sub ShowActiveSheet()
        Dim Workbook As Excel.Workbook = Application.ActiveWorkbook
        Dim Sheet As Excel.Worksheet = Workbook.ActiveSheet

        cbSheets.Items.Clear()
        cbSheets.Items.AddRange(Workbook.Sheets.Select(Function(S) S.Name).ToArray())
        cbSheets.SelectedIndex = Workbook.Sheets.IndexOf(Sheet)
        gridCells.Rows.Clear()
        ' Shows only the used columns plus five spare and the used rows plus ten, so an empty
        ' sheet gives 5 by 10, unlike Excel, whose grid always spans the whole sheet.
        gridCells.ColumnCount = Sheet.Values.Keys.Select(Function(Cell) Cell.Column).DefaultIfEmpty().Max() + 5
        gridCells.RowCount = Sheet.Values.Keys.Select(Function(Cell) Cell.Row).DefaultIfEmpty().Max() + 10
        For Each Column As DataGridViewColumn In gridCells.Columns
            Column.HeaderText = (Column.Index + 1).ToString()
        Next
        For Each Row As DataGridViewRow In gridCells.Rows
            Row.HeaderCell.Value = (Row.Index + 1).ToString()
            For Each Cell As DataGridViewCell In Row.Cells
                Cell.Value = Sheet.Cells(Row.Index + 1, Cell.ColumnIndex + 1).Text
            Next
        Next
    End Sub

End Class
