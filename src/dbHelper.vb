Imports System.Data.SqlClient

Namespace Global.Melralin.Solutions.swdbhelper

    ''' <summary>
    ''' Runs SQL text on one of the program's open connections.
    ''' </summary>
    Public Module dbHelper

        ''' <summary>
        ''' Returns a reader that is still open on cn. The caller must close it before cn can run
        ''' another command, unless MARS is on. The command text runs exactly as given.
        ''' </summary>
        Public Function ExecuteReader(ByVal cn As SqlConnection, ByVal commandType As CommandType, ByVal commandText As String) As SqlDataReader
            Dim cmd As New SqlCommand(commandText, cn)
            cmd.CommandType = commandType
            Return cmd.ExecuteReader()
        End Function

        ''' <summary>
        ''' Returns the count of rows affected; SqlCommand gives -1 for statements that affect no
        ''' rows, such as DDL.
        ''' </summary>
        Public Function ExecuteNonQuery(ByVal cn As SqlConnection, ByVal commandType As CommandType, ByVal commandText As String) As Integer
            Dim cmd As New SqlCommand(commandText, cn)
            cmd.CommandType = commandType
            Return cmd.ExecuteNonQuery()
        End Function

    End Module

End Namespace
