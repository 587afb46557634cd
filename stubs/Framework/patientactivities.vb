' Stands in for the practice program's patient screens that Options hands documents to
' (Melralin.Solutions.chirowrite.patientactivities): HealthVaultConnect, SendDirectEmail and
' RecordCommunication. HealthVault (a cloud account service) and Direct (a secure-mail network) are
' outside services and are not rebuilt: each window only shows what it was handed, keeps the values
' a caller may read as read-only properties, and closes with its button.

Namespace Melralin.Solutions.chirowrite.patientactivities

    ''' <summary>A window listing what a screen was handed, with a button that closes it.</summary>
    Public Class HandOverWindow
        Inherits Form

        Private txtHandedOver As TextBox
        Private WithEvents btnClose As Button

        Protected Sub New(ByVal Title As String, ByVal ParamArray Lines() As String)
            txtHandedOver = New TextBox
            btnClose = New Button
            SuspendLayout()
            txtHandedOver.Multiline = True
            txtHandedOver.ReadOnly = True
            txtHandedOver.ScrollBars = ScrollBars.Vertical
            txtHandedOver.Location = New Point(12, 12)
            txtHandedOver.Size = New Size(456, 120)
            txtHandedOver.Text = String.Join(Environment.NewLine, Lines)
            txtHandedOver.Name = "txtHandedOver"
            btnClose.Location = New Point(393, 140)
            btnClose.Size = New Size(75, 28)
            btnClose.Text = "Close"
            btnClose.Name = "btnClose"
            ClientSize = New Size(480, 180)
            Controls.Add(txtHandedOver)
            Controls.Add(btnClose)
            FormBorderStyle = FormBorderStyle.FixedDialog
            Text = Title
            ResumeLayout(False)
        End Sub

        Private Sub btnClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnClose.Click
            Close()
        End Sub

    End Class

    ''' <summary>The HealthVault hand-over: the document and the visit it is for.</summary>
    Public Class HealthVaultConnect
        Inherits HandOverWindow

        Public ReadOnly Property FileName As String
        Public ReadOnly Property VisitDate As String
        Public ReadOnly Property AllInfoProvided As Boolean
        ''' <summary>"Summ" clinical summary, "Time" timely access.</summary>
        Public ReadOnly Property SendType As String

        Public Sub New(ByVal FileName As String, ByVal Flag As Boolean, ByVal VisitDate As String, ByVal AllInfoProvided As Boolean, ByVal SendType As String)
            MyBase.New("HealthVault", "File: " & FileName, "Flag: " & Flag.ToString, "Visit date: " & VisitDate, _
                       "All info provided: " & AllInfoProvided.ToString, "Send type: " & SendType)
            Me.FileName = FileName
            Me.VisitDate = VisitDate
            Me.AllInfoProvided = AllInfoProvided
            Me.SendType = SendType
        End Sub
    End Class

    ''' <summary>The Direct mail hand-over: the document, what kind of send it is and the provider.</summary>
    Public Class SendDirectEmail
        Inherits HandOverWindow

        Public ReadOnly Property FullFileName As String
        Public ReadOnly Property FileName As String
        ''' <summary>0 clinical summary, 1 summary of care with all info, 2 without.</summary>
        Public ReadOnly Property SendType As Integer
        Public ReadOnly Property ProviderId As Integer

        Public Sub New(ByVal FullFileName As String, ByVal FileName As String, ByVal Flag As Boolean, ByVal SendType As Integer, ByVal ProviderId As Integer)
            MyBase.New("Send Direct Email", "Full file name: " & FullFileName, "File name: " & FileName, "Flag: " & Flag.ToString, _
                       "Send type: " & SendType.ToString, "Provider id: " & ProviderId.ToString)
            Me.FullFileName = FullFileName
            Me.FileName = FileName
            Me.SendType = SendType
            Me.ProviderId = ProviderId
        End Sub
    End Class

    ''' <summary>The host's screen that records a communication with the patient.</summary>
    Public Class RecordCommunication
        Inherits HandOverWindow

        Public ReadOnly Property VisitDate As String
        Public ReadOnly Property AllInfoProvided As Boolean

        Public Sub New(ByVal CommunicationType As Integer, ByVal VisitDate As String, ByVal AllInfoProvided As Boolean)
            MyBase.New("Record Communication", "Type: " & CommunicationType.ToString, "Visit date: " & VisitDate, _
                       "All info provided: " & AllInfoProvided.ToString)
            Me.VisitDate = VisitDate
            Me.AllInfoProvided = AllInfoProvided
        End Sub
    End Class

End Namespace
