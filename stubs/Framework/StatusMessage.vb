' Stands in for the practice program's status window (Melralin.Solutions.Globals.StatusMessage): a
' small window showing a message while long work runs.

Namespace Melralin.Solutions.Globals

    Public Class StatusMessage
        Inherits Form

        Private lblMessage As Label

        Public Sub New(ByVal Message As String)
            lblMessage = New Label
            SuspendLayout()
            lblMessage.Dock = DockStyle.Fill
            lblMessage.TextAlign = ContentAlignment.MiddleCenter
            lblMessage.Text = Message
            ClientSize = New Size(360, 80)
            Controls.Add(lblMessage)
            ControlBox = False
            FormBorderStyle = FormBorderStyle.FixedDialog
            ShowInTaskbar = False
            Text = "Status"
            ResumeLayout(False)
        End Sub

    End Class

End Namespace
