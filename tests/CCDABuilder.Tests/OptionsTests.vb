Imports CCDABuilder

' Jobs 1 to 8: the Options window for a patient, as the start opens it.
Public Class OptionsTests
    Implements IDisposable

    Private Shared Function D(m As Integer, day As Integer) As String
        Return New Date(2024, m, day).ToShortDateString()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseAll()
    End Sub

    <Fact>
    Public Sub OpeningAPatientListsCasesAndTheFirstCasesVisitDates()
        Dim texts As List(Of String) = Nothing
        Dim f = OpenOptions(1, texts)
        Assert.Empty(texts)
        Dim cases = Control(Of ComboBox)(f, "cmbCases")
        Assert.Equal({"Low back pain after lifting,  Last: " & D(12, 16) & ",  First: " & D(12, 2), "Annual Exam"}, cases.Items.Cast(Of String)())
        Assert.Equal(0, cases.SelectedIndex)
        Assert.Equal({D(12, 2), D(12, 9), D(12, 16)}, Control(Of ComboBox)(f, "cmbToDt").Items.Cast(Of String)())
        Assert.Equal({D(12, 2), D(12, 9), D(12, 16)}, Control(Of ComboBox)(f, "cmbFromDt").Items.Cast(Of String)())
        Assert.True(Control(Of RadioButton)(f, "rbClinicalSummary").Checked)
        Assert.True(Control(Of Button)(f, "pbCreate").Enabled)
    End Sub

End Class
