' A form that, after a Yes confirmation, loads patient IDs from the patient table and reads the
' date range from two date pickers. It passes both to a new Options instance and disposes that
' instance as soon as construction returns. A status window and the hourglass stay up for the
' whole run.
Imports melralin.solutions.globals.swglobals
Imports melralin.solutions.swdbhelper.dbhelper

Public Class DataPortability
    Inherits melralin.solutions.swfrmStandard.swfrmStandard
    Dim aPatientIds As New ArrayList
    Dim bSuccesfull As Boolean
    Dim StartDt As String
    Dim EndDt As String
    Private Sub pbCreate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbCreate.Click
        If Windows.Forms.MessageBox.Show("CCDA Creation might take several minutes. Are you sure you would like to continue?", "Validation", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            Dim Options As Options
            Dim aMessage As New melralin.solutions.globals.StatusMessage("Please Wait....This make take several mintues.")
            HourGlass(True)
            aMessage.StartPosition = FormStartPosition.CenterScreen
            aMessage.Show()
            aMessage.Refresh()
            'Get the patientids from the patient table
            GetPatients()

            ' ToShortDateString drops the time and follows the current culture's short date
            ' format, so the range is passed on in that form.
            StartDt = Me.dtpFromDate.Value.ToShortDateString
            EndDt = Me.dtpToDate.Value.ToShortDateString
            Options = New Options(aPatientIds, StartDt, EndDt)
            Options.Dispose()
            HourGlass(False)
            aMessage.Close()
        Else
            Exit Sub
        End If
    End Sub
    Private Sub GetPatients()
        ' Cleared first so that repeated clicks on Create do not carry IDs over from earlier runs.
        aPatientIds.Clear()
        Dim DataReader As SqlClient.SqlDataReader
        Dim sSQL As String
        'Get the last ten patients when debugging, otherwise all patients
        If gSystemDebugLevel Then
            sSQL = "SELECT TOP 10 p.patient_id from patient p  ORDER BY patient_id DESC "
        Else
            sSQL = "SELECT p.patient_id from patient p "
        End If
        DataReader = ExecuteReader(gDBConnection1, CommandType.Text, sSQL)
        Do While DataReader.Read
            aPatientIds.Add(intNullToEmpty(DataReader(0)))
        Loop
        DataReader.Close()
    End Sub
End Class
