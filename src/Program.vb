Imports Melralin.Solutions.Globals.swglobals

''' <summary>
''' The start: does the practice program's part (the open connection, the program's folder and the
''' current patient) and opens Options for a patient id given on the command line, otherwise
''' DataPortability. The program ends when its last window closes.
''' </summary>
Friend Module Program

    Public Sub Main(ByVal args() As String)
        gDBConnection1 = New SqlClient.SqlConnection(Configuration.ConfigurationManager.ConnectionStrings("Practice").ConnectionString)
        gDBConnection1.Open()
        gApplicationExeDirectory = AppDomain.CurrentDomain.BaseDirectory
        If args.Length > 0 Then
            gnCurrentPatientId = CInt(args(0))
            Call New Options(gnCurrentPatientId).Show()
        Else
            Call New DataPortability().Show()
        End If
        AddHandler Application.Idle, Sub() If Application.OpenForms.Count = 0 Then Application.ExitThread()
        Application.Run()
    End Sub

End Module
