''' <summary>
''' Shows an error's message and details as a modal window.
''' </summary>
Public Class frmError
    Inherits Form

    Private ReadOnly txtError As New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both, .Dock = DockStyle.Fill}
    Private ReadOnly btOK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}

    Public Sub New()
        Controls.AddRange({txtError, btOK})
        AcceptButton = btOK
        Size = New Size(600, 400)
        StartPosition = FormStartPosition.CenterScreen
    End Sub

    Public Sub ShowError(ByVal ex As Exception, ByVal Caption As String)
        Text = Caption
        ' Message, a blank line, then ToString, which repeats the message with the exception type
        ' and stack trace.
        txtError.Text = ex.Message & vbCrLf & vbCrLf & ex.ToString()
        ' Blocks until closed; OK is also the Accept button, so Enter closes it.
        ShowDialog()
    End Sub

End Class
