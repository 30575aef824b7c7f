' Stand-in for the InfoBox library's InformationBox: a small modal box with the text, title and icon, a
' "Do not show this again" check box and OK. The check box's state is handed back through checkState.
Namespace InfoBox

    Public Enum InformationBoxCheckBox
        Show
    End Enum

    Public Enum InformationBoxOrder
        TopMost
    End Enum

    Public Class InformationBox
        Public Shared Function Show(ByVal text As String, ByRef checkState As CheckState, ByVal title As String, ByVal icon As Icon, ByVal checkBox As InformationBoxCheckBox, ByVal order As InformationBoxOrder) As DialogResult
            Using box As New Form, message As New Label, doNotShow As New CheckBox, ok As New Button
                box.Text = title
                box.Icon = icon
                box.TopMost = (order = InformationBoxOrder.TopMost)
                box.FormBorderStyle = FormBorderStyle.FixedDialog
                box.ClientSize = New Size(420, 130)
                message.SetBounds(12, 12, 396, 60)
                message.Text = text
                doNotShow.SetBounds(12, 90, 250, 24)
                doNotShow.Text = "Do not show this again"
                doNotShow.Visible = (checkBox = InformationBoxCheckBox.Show)
                ok.SetBounds(330, 90, 78, 26)
                ok.Text = "OK"
                ok.DialogResult = DialogResult.OK
                box.AcceptButton = ok
                box.Controls.AddRange({message, doNotShow, ok})
                Dim result As DialogResult = box.ShowDialog()
                checkState = doNotShow.CheckState
                Return result
            End Using
        End Function
    End Class

End Namespace
