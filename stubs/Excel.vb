' Stand-in for Microsoft.Office.Interop.Excel, the interop assembly of Excel, which cannot run
' here. Only the members that the add-in calls; cells are really stored and Find really searches.

Namespace Microsoft.Office.Interop.Excel

    Public Enum XlFindLookIn
        xlValues = -4163
    End Enum

    Public Enum XlLookAt
        xlPart = 2
    End Enum

    Public Enum XlSearchOrder
        xlByRows = 1
        xlByColumns = 2
    End Enum

    Public Enum XlSearchDirection
        xlPrevious = 2
    End Enum

    Public Class Application
        Public Property ActiveWorkbook As Workbook
    End Class

    Public Class Workbook
        Public ReadOnly Property Sheets As New Sheets(Me)
        Public Property ActiveSheet As Worksheet

        ''' <summary>A new workbook holds one empty sheet, as in Excel.</summary>
        Public Sub New()
            Sheets.Add()
        End Sub

        Public ReadOnly Property Worksheets As Sheets
            Get
                Return Sheets
            End Get
        End Property
    End Class

    Public Class Sheets
        Inherits List(Of Worksheet)

        Private ReadOnly mWorkbook As Workbook

        Friend Sub New(ByVal Workbook As Workbook)
            mWorkbook = Workbook
        End Sub

        ''' <summary>Adds a sheet named "SheetN" and makes it the active one, as Excel does.</summary>
        Public Overloads Function Add() As Worksheet
            Dim Sheet As New Worksheet With {.Name = "Sheet" & (Count + 1)}
            Add(Sheet)
            mWorkbook.ActiveSheet = Sheet
            Return Sheet
        End Function
    End Class

    Public Class Worksheet
        Public Property Name As String
        ''' <summary>The cells that hold a value, by row and column.</summary>
        Friend ReadOnly Values As New Dictionary(Of (Row As Integer, Column As Integer), Object)

        Public ReadOnly Property Cells As Range
            Get
                Return New Range(Me, 1, 1)
            End Get
        End Property

        ''' <summary>One cell by its A1 address.</summary>
        Public ReadOnly Property Range(ByVal Cell1 As Object) As Range
            Get
                Dim Address As String = CStr(Cell1).ToUpperInvariant()
                Dim Letters As String = Address.TrimEnd("0123456789".ToCharArray())
                Dim Column As Integer = 0
                For Each Letter As Char In Letters
                    Column = Column * 26 + AscW(Letter) - AscW("A"c) + 1
                Next
                Return New Range(Me, CInt(Address.Substring(Letters.Length)), Column)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A cell of a sheet; Cells is the range that starts at A1 and spans the whole sheet.
    ''' </summary>
    Public Class Range
        Private ReadOnly mSheet As Worksheet
        Public ReadOnly Property Row As Integer
        Public ReadOnly Property Column As Integer

        Friend Sub New(ByVal Sheet As Worksheet, ByVal Row As Integer, ByVal Column As Integer)
            mSheet = Sheet
            Me.Row = Row
            Me.Column = Column
        End Sub

        ''' <summary>
        ''' Reads the cell at row and column as a Range; writing stores its value, and an empty value
        ''' clears it. As in Excel, a string that reads as a number is stored as that number, and a
        ''' leading apostrophe keeps the rest of the string as text.
        ''' </summary>
        Default Public Property Item(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As Object
            Get
                Return New Range(mSheet, Row + RowIndex - 1, Column + ColumnIndex - 1)
            End Get
            Set(ByVal Value As Object)
                Dim Key = (Row + RowIndex - 1, Column + ColumnIndex - 1)
                Dim Number As Double
                If Value Is Nothing OrElse "".Equals(Value) Then
                    mSheet.Values.Remove(Key)
                ElseIf TypeOf Value Is String AndAlso CStr(Value).StartsWith("'") Then
                    mSheet.Values(Key) = CStr(Value).Substring(1)
                ElseIf TypeOf Value Is String AndAlso Double.TryParse(CStr(Value), Number) Then
                    mSheet.Values(Key) = Number
                Else
                    mSheet.Values(Key) = Value
                End If
            End Set
        End Property

        Public ReadOnly Property Text As String
            Get
                Dim Value As Object = Nothing
                mSheet.Values.TryGetValue((Row, Column), Value)
                Return Convert.ToString(Value)
            End Get
        End Property

        ''' <summary>
        ''' Searches the sheet's cells that hold a value in the order given, starting after the
        ''' cell After and wrapping round at the end, as Excel does. Nothing when none matches.
        ''' </summary>
        Public Function Find(ByVal What As Object, ByVal After As Range, ByVal LookIn As XlFindLookIn, ByVal LookAt As XlLookAt, ByVal SearchOrder As XlSearchOrder, ByVal SearchDirection As XlSearchDirection) As Range
            Dim OrderKey = Function(Cell As (Row As Integer, Column As Integer)) If(SearchOrder = XlSearchOrder.xlByRows, (Cell.Row, Cell.Column), (Cell.Column, Cell.Row))
            Dim Sign As Integer = If(SearchDirection = XlSearchDirection.xlPrevious, -1, 1)
            ' xlPart: the value needs only to hold What, where "*" and "?" are wildcards.
            Dim Cells = mSheet.Values.Where(Function(Cell) Convert.ToString(Cell.Value) Like "*" & CStr(What) & "*").Select(Function(Cell) Cell.Key).OrderBy(OrderKey).ToList()
            If Cells.Count = 0 Then Return Nothing
            If Sign < 0 Then Cells.Reverse()
            ' The first cell past After in the search direction, else the first one after wrapping round.
            Dim AfterKey = OrderKey((After.Row, After.Column))
            Dim Index As Integer = Cells.FindIndex(Function(Cell) Sign * OrderKey(Cell).CompareTo(AfterKey) > 0)
            Dim Hit = Cells(Math.Max(Index, 0))
            Return New Range(mSheet, Hit.Row, Hit.Column)
        End Function
    End Class

End Namespace
