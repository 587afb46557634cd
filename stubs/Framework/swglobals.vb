' Stands in for the practice program's globals (Melralin.Solutions.Globals.swglobals): the open
' connection, the current patient, the program's settings, the null-to-empty readers of database
' values, the CDC Race and Ethnicity codes and the window helpers.

Namespace Melralin.Solutions.Globals

    Public Module swglobals

        ''' <summary>The open connection every query uses; the start opens it.</summary>
        Public gDBConnection1 As System.Data.SqlClient.SqlConnection
        ''' <summary>The patient the program has open.</summary>
        Public gnCurrentPatientId As Integer
        Public gSystemDebugLevel As Boolean
        ''' <summary>Hours between the practice's time and the server's.</summary>
        Public gTimeOffset As Integer
        ''' <summary>The program's folder, ending in a separator.</summary>
        Public gApplicationExeDirectory As String

        Public Function sNullToEmpty(ByVal Value As Object) As String
            If Value Is Nothing OrElse Value Is DBNull.Value Then
                Return ""
            End If
            Return CStr(Value)
        End Function

        Public Function intNullToEmpty(ByVal Value As Object) As Integer
            If Value Is Nothing OrElse Value Is DBNull.Value Then
                Return 0
            End If
            Return CInt(Value)
        End Function

        Public Function smallintNullToEmpty(ByVal Value As Object) As Short
            If Value Is Nothing OrElse Value Is DBNull.Value Then
                Return 0
            End If
            Return CShort(Value)
        End Function

        Public Function bigintNullToEmpty(ByVal Value As Object) As Long
            If Value Is Nothing OrElse Value Is DBNull.Value Then
                Return 0
            End If
            Return CLng(Value)
        End Function

        Public Function dtNullToEmpty(ByVal Value As Object) As Date
            If Value Is Nothing OrElse Value Is DBNull.Value Then
                Return Date.MinValue
            End If
            Return CDate(Value)
        End Function

        ''' <summary>The CDC Race and Ethnicity code of a race description; "" for one it doesn't know.</summary>
        Public Function getRaceCode(ByVal Race As String) As String
            Select Case Race.Trim().ToLower()
                Case "american indian or alaska native"
                    Return "1002-5"
                Case "asian"
                    Return "2028-9"
                Case "black or african american"
                    Return "2054-5"
                Case "native hawaiian or other pacific islander"
                    Return "2076-8"
                Case "white"
                    Return "2106-3"
                Case "other race"
                    Return "2131-1"
                Case Else
                    Return ""
            End Select
        End Function

        ''' <summary>The CDC Race and Ethnicity code of an ethnicity description; "" for one it doesn't know.</summary>
        Public Function getEthnicCode(ByVal Ethnicity As String) As String
            Select Case Ethnicity.Trim().ToLower()
                Case "hispanic or latino"
                    Return "2135-2"
                Case "not hispanic or latino"
                    Return "2186-5"
                Case Else
                    Return ""
            End Select
        End Function

        ''' <summary>Turns the wait cursor on or off.</summary>
        Public Sub HourGlass(ByVal bOn As Boolean)
            If bOn Then
                Cursor.Current = Cursors.WaitCursor
            Else
                Cursor.Current = Cursors.Default
            End If
        End Sub

        ''' <summary>Centres a window the program opens (the host's tab area; here the screen).</summary>
        Public Sub CenterWindowInTab(ByVal frm As Form)
            frm.StartPosition = FormStartPosition.CenterScreen
        End Sub

    End Module

End Namespace
