''' <summary>
''' The main window: Python source in the upper box, Convert, and the Visual Basic in the lower box.
''' </summary>
Public Class Form1
    Inherits Form
    ReadOnly txtPython As New TextBox With {.Multiline = True, .ScrollBars = ScrollBars.Both, .WordWrap = False, .Dock = DockStyle.Top, .Height = 200}
    WithEvents btnConvert As New Button With {.Text = "Convert", .Dock = DockStyle.Top}
    ReadOnly txtVB As New TextBox With {.Multiline = True, .ScrollBars = ScrollBars.Both, .WordWrap = False, .Dock = DockStyle.Fill}

    Public Sub New()
        Text = "WindowsApp1"
        ClientSize = New Drawing.Size(600, 440)
        ' The last control added docks first, so the Python box ends up on top.
        Controls.AddRange({txtVB, btnConvert, txtPython})
    End Sub

    Private Sub btnConvert_Click(sender As Object, e As EventArgs) Handles btnConvert.Click
        txtVB.Text = ConvertCode(txtPython.Text)
    End Sub
End Class
