Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' The add-in that Excel loads: it holds Excel's Application and creates the add-in's ribbon.
''' </summary>
Public Class ThisAddIn
    Inherits Microsoft.Office.Tools.AddIn

    ''' <summary>
    ''' Set only by the constructor, from the Application object the host passes in.
    ''' </summary>
    Friend ReadOnly Application As Excel.Application

    Public Sub New(ByVal Application As Excel.Application)
        Me.Application = Application
        ' Globals gives other code this instance without a reference; each new add-in instance
        ' replaces the previous one.
        Globals.ThisAddIn = Me
    End Sub

    Protected Overrides Function CreateRibbonObjects() As Microsoft.Office.Tools.Ribbon.OfficeRibbon()
        ' Globals.Ribbons stays Nothing until the host calls this; the array returned holds the
        ' collection's own ribbons.
        Globals.Ribbons = New ThisRibbonCollection({New ExcelResxRibbon})
        Return Globals.Ribbons.ToArray()
    End Function

End Class

Friend NotInheritable Class Globals
    Friend Shared ThisAddIn As ThisAddIn
    Friend Shared Ribbons As ThisRibbonCollection
End Class

Partial Class ThisRibbonCollection
    Inherits Microsoft.Office.Tools.Ribbon.RibbonReadOnlyCollection

    Friend Sub New(ByVal Ribbons As Microsoft.Office.Tools.Ribbon.OfficeRibbon())
        MyBase.New(Ribbons)
    End Sub
End Class
