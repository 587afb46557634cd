Imports System.Data.SqlClient
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports Melralin.Solutions.Globals.swglobals
Imports CCDABuilder

' The windows share one practice database, so their tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The test practice: the SQL Server stand-in on a free port with the schema and data.sql, opened the
''' way the start opens it, with ccr_path pointing at a folder of the test run's own.
''' </summary>
Public Module Practice

    Public Folder As String
    Private started As Boolean

    Public Sub Open()
        If started Then Return
        Dim here As String = AppDomain.CurrentDomain.BaseDirectory
        Dim work As String = Path.Combine(Path.GetTempPath(), "ccda-tests-" & Guid.NewGuid().ToString("N"))
        Folder = Path.Combine(work, "docs")
        Directory.CreateDirectory(Folder)
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        SqlServer.Start(port, Path.Combine(work, "practice.db"), Path.Combine(here, "schema.sql"), Path.Combine(here, "data.sql"))
        gDBConnection1 = New SqlConnection("Data Source=127.0.0.1," & port & ";User ID=sa;Password=practice")
        gDBConnection1.Open()
        gApplicationExeDirectory = here.TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar
        ' xdg-open hands a saved document to $BROWSER; here the viewer does nothing.
        Environment.SetEnvironmentVariable("BROWSER", "true")
        Execute("UPDATE mu_setup SET ccr_path = @Path", New SqlParameter("@Path", Folder))
        started = True
    End Sub

    Public Function Scalar(sql As String, ParamArray p() As SqlParameter) As Object
        Using cmd As New SqlCommand(sql, gDBConnection1)
            cmd.Parameters.AddRange(p)
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Public Sub Execute(sql As String, ParamArray p() As SqlParameter)
        Using cmd As New SqlCommand(sql, gDBConnection1)
            cmd.Parameters.AddRange(p)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Private Function Documents() As String()
        Return Directory.GetFiles(Folder, "*.xml")
    End Function

    ' The documents with their write times, so a test sees the files it wrote even when another
    ' test saved one of the same name in the same second.
    Public Function Snapshot() As Dictionary(Of String, Date)
        Return Documents().ToDictionary(Function(d) d, Function(d) File.GetLastWriteTimeUtc(d))
    End Function

    Public Function Written(before As Dictionary(Of String, Date)) As String()
        Return Documents().Where(Function(d) Not before.ContainsKey(d) OrElse before(d) <> File.GetLastWriteTimeUtc(d)).ToArray()
    End Function

    ''' <summary>
    ''' Runs action while a timer answers each message box that opens, in turn, with the given
    ''' buttons ("Yes", "No" or "OK"); returns the texts of the boxes it answered.
    ''' </summary>
    Public Function Answering(action As Action, ParamArray replies() As String) As List(Of String)
        Dim texts As New List(Of String)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms
                                       If f.GetType().Name <> "MessageBoxForm" Then Continue For
                                       texts.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                                       Dim reply As String = If(texts.Count <= replies.Length, replies(texts.Count - 1), "OK")
                                       For Each b As Button In f.Controls.OfType(Of Button)()
                                           If b.Text.Replace("&", "") = reply Then b.PerformClick()
                                       Next
                                       Exit For
                                   Next
                               End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Stop()
            timer.Dispose()
        End Try
        Return texts
    End Function

    ''' <summary>Options for a patient as the start opens it, shown.</summary>
    Public Function OpenOptions(patientId As Integer, ByRef texts As List(Of String)) As Options
        Open()
        gnCurrentPatientId = patientId
        Dim form As Options = Nothing
        texts = Answering(Sub() form = New Options(patientId))
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    Public Function Control(Of T As Control)(form As Form, name As String) As T
        Return DirectCast(form.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>Closes every window a test left open (Options, the screens it handed on to).</summary>
    Public Sub CloseAll()
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToArray()
            f.Dispose()
        Next
    End Sub

    Public Sub Click(form As Form, name As String)
        Control(Of Button)(form, name).PerformClick()
    End Sub

End Module
