' Stand-in for the VSTO runtime's Microsoft.Office.Tools and Microsoft.Office.Tools.Ribbon, a part
' of Excel that cannot run here. Only the members that the add-in calls; the Excel window
' (ExcelWindow.vb) loads the add-in, shows its ribbons, raises Load and clicks the buttons.

Namespace Microsoft.Office.Tools

    ''' <summary>The base of the add-in class that Excel creates with its Application.</summary>
    Public MustInherit Class AddIn
        ''' <summary>Excel asks the add-in for its ribbons once, after creating it.</summary>
        Protected Friend MustOverride Function CreateRibbonObjects() As Ribbon.OfficeRibbon()
    End Class

End Namespace

Namespace Microsoft.Office.Tools.Ribbon

    Public Enum RibbonControlIdType
        Custom
    End Enum

    Public Class RibbonControlId
        Public Property ControlIdType As RibbonControlIdType
    End Class

    Public Class RibbonUIEventArgs
        Inherits EventArgs
    End Class

    Public Class RibbonControlEventArgs
        Inherits EventArgs
    End Class

    ''' <summary>What the ribbon, its tabs and its groups share. Layout is left to Excel.</summary>
    Public MustInherit Class RibbonComponent
        Inherits Component
        Public Property Name As String
        Public Property Label As String

        Public Sub SuspendLayout()
        End Sub

        Public Sub ResumeLayout(ByVal PerformLayout As Boolean)
        End Sub

        Public Sub PerformLayout()
        End Sub
    End Class

    Public Class OfficeRibbon
        Inherits RibbonComponent
        Public Property RibbonType As String
        Public ReadOnly Property Tabs As New List(Of RibbonTab)
        Public Event Load As EventHandler(Of RibbonUIEventArgs)

        Friend Sub RaiseLoad()
            RaiseEvent Load(Me, New RibbonUIEventArgs)
        End Sub
    End Class

    Public Class RibbonTab
        Inherits RibbonComponent
        Public ReadOnly Property ControlId As New RibbonControlId
        Public ReadOnly Property Groups As New List(Of RibbonGroup)
    End Class

    Public Class RibbonGroup
        Inherits RibbonComponent
        Public ReadOnly Property Items As New List(Of RibbonButton)
    End Class

    Public Class RibbonButton
        Inherits RibbonComponent
        Public Property Image As Image
        Public Property ShowImage As Boolean
        Public Event Click As EventHandler(Of RibbonControlEventArgs)

        Friend Sub PerformClick()
            RaiseEvent Click(Me, New RibbonControlEventArgs)
        End Sub
    End Class

    Public Class RibbonReadOnlyCollection
        Inherits ReadOnlyCollection(Of OfficeRibbon)

        Public Sub New(ByVal Ribbons As IList(Of OfficeRibbon))
            MyBase.New(Ribbons)
        End Sub

        Public Function GetRibbon(Of T As OfficeRibbon)() As T
            Return Me.OfType(Of T)().FirstOrDefault()
        End Function
    End Class

End Namespace
