Imports Excel = Microsoft.Office.Interop.Excel

Partial Class ExcelResxRibbon
    Inherits Microsoft.Office.Tools.Ribbon.OfficeRibbon

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support 
        If (container IsNot Nothing) Then
            container.Add(Me)
        End If

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

    End Sub

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Component Designer.
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer.
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.tabResxSupport = New Microsoft.Office.Tools.Ribbon.RibbonTab
        Me.groupResxFile = New Microsoft.Office.Tools.Ribbon.RibbonGroup
        Me.btSaveResxFile = New Microsoft.Office.Tools.Ribbon.RibbonButton
        Me.btOpenResxFile = New Microsoft.Office.Tools.Ribbon.RibbonButton
        Me.tabResxSupport.SuspendLayout()
        Me.groupResxFile.SuspendLayout()
        Me.SuspendLayout()
        '
        'tabResxSupport
        '
        Me.tabResxSupport.ControlId.ControlIdType = Microsoft.Office.Tools.Ribbon.RibbonControlIdType.[Custom]
        Me.tabResxSupport.Groups.Add(Me.groupResxFile)
        Me.tabResxSupport.Label = "TabAddIns"
        Me.tabResxSupport.Name = "tabResxSupport"
        '
        'groupResxFile
        '
        Me.groupResxFile.Items.Add(Me.btOpenResxFile)
        Me.groupResxFile.Items.Add(Me.btSaveResxFile)
        Me.groupResxFile.Label = "Single resx file"
        Me.groupResxFile.Name = "groupResxFile"
        '
        'btSaveResxFile
        '
        Me.btSaveResxFile.Image = My.Resources.Resources.Save
        Me.btSaveResxFile.Label = "Save resx file"
        Me.btSaveResxFile.Name = "btSaveResxFile"
        Me.btSaveResxFile.ShowImage = True
        '
        'btOpenResxFile
        '
        Me.btOpenResxFile.Image = My.Resources.Resources.ResourceResx
        Me.btOpenResxFile.Label = "Open resx file"
        Me.btOpenResxFile.Name = "btOpenResxFile"
        Me.btOpenResxFile.ShowImage = True
        '
        'ExcelResxRibbon
        '
        Me.Name = "ExcelResxRibbon"
        Me.RibbonType = "Microsoft.Excel.Workbook"
        Me.Tabs.Add(Me.tabResxSupport)
        Me.tabResxSupport.ResumeLayout(False)
        Me.tabResxSupport.PerformLayout()
        Me.groupResxFile.ResumeLayout(False)
        Me.groupResxFile.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tabResxSupport As Microsoft.Office.Tools.Ribbon.RibbonTab
    Friend WithEvents groupResxFile As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents btOpenResxFile As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents btSaveResxFile As Microsoft.Office.Tools.Ribbon.RibbonButton

End Class

Partial Class ThisRibbonCollection

    <System.Diagnostics.DebuggerNonUserCode()> _
    Friend ReadOnly Property ExcelResxRibbon() As ExcelResxRibbon
        Get
            Return Me.GetRibbon(Of ExcelResxRibbon)()
        End Get
    End Property
End Class
