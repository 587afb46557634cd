' Stands in for the practice program's database helper (Melralin.Solutions.swdbhelper.dbhelper):
' runs commands on the open connection, gives the next free key of a table's column and writes the
' audit rows (table audit_log).

Imports System.Data.SqlClient
Imports Melralin.Solutions.Globals.swglobals

Namespace Melralin.Solutions.swdbhelper

    Public Module dbhelper

        Private Function NewCommand(ByVal conn As SqlConnection, ByVal cmdType As CommandType, ByVal cmdText As String, ByVal cmdParms() As SqlParameter) As SqlCommand
            Dim cmd As New SqlCommand(cmdText, conn)
            cmd.CommandType = cmdType
            If cmdParms IsNot Nothing Then
                cmd.Parameters.AddRange(cmdParms)
            End If
            Return cmd
        End Function

        ''' <summary>Runs the command on conn and returns its reader; the caller closes it.</summary>
        Public Function ExecuteReader(ByVal conn As SqlConnection, ByVal cmdType As CommandType, ByVal cmdText As String, ByVal ParamArray cmdParms() As SqlParameter) As SqlDataReader
            Return NewCommand(conn, cmdType, cmdText, cmdParms).ExecuteReader()
        End Function

        ''' <summary>Runs the command on conn and returns the number of rows it touched.</summary>
        Public Function ExecuteNonQuery(ByVal conn As SqlConnection, ByVal cmdType As CommandType, ByVal cmdText As String, ByVal ParamArray cmdParms() As SqlParameter) As Integer
            Return NewCommand(conn, cmdType, cmdText, cmdParms).ExecuteNonQuery()
        End Function

        ''' <summary>The next free key of the column: one more than its largest value, 1 for an empty table.</summary>
        Public Function GetKey(ByVal TableName As String, ByVal ColumnName As String) As Integer
            Dim cmd As SqlCommand = NewCommand(gDBConnection1, CommandType.Text, "SELECT COALESCE(MAX(" & ColumnName & "), 0) + 1 FROM " & TableName, Nothing)
            Return CInt(cmd.ExecuteScalar())
        End Function

        ''' <summary>Writes one row to audit_log: which screen did what to which table for which patient.</summary>
        Public Sub AuditInsert(ByVal ScreenId As Integer, ByVal PatientId As Integer, ByVal Key1 As Integer, ByVal Key2 As Integer, ByVal Description As String, ByVal Detail As String, ByVal TableName As String, ByVal Action As String, ByVal ActionCode As String)
            ExecuteNonQuery(gDBConnection1, CommandType.Text, _
                "INSERT INTO audit_log (audit_id, screen_id, patient_id, key1, key2, description, detail, table_name, action, action_code, audit_dt) " & _
                "VALUES (@AuditId, @ScreenId, @PatientId, @Key1, @Key2, @Description, @Detail, @TableName, @Action, @ActionCode, @AuditDt)", _
                New SqlParameter("@AuditId", GetKey("audit_log", "audit_id")), _
                New SqlParameter("@ScreenId", ScreenId), _
                New SqlParameter("@PatientId", PatientId), _
                New SqlParameter("@Key1", Key1), _
                New SqlParameter("@Key2", Key2), _
                New SqlParameter("@Description", Description), _
                New SqlParameter("@Detail", Detail), _
                New SqlParameter("@TableName", TableName), _
                New SqlParameter("@Action", Action), _
                New SqlParameter("@ActionCode", ActionCode), _
                New SqlParameter("@AuditDt", Now.AddHours(gTimeOffset)))
        End Sub

    End Module

End Namespace
