Imports System.Data.OleDb
Namespace Global.DbUtilsModule.DbUtils
    Public Class CDBUtil
        ''' <summary>
        ''' Each call builds its own adapter and table. Neither method here closes or disposes the
        ''' connection it is given.
        ''' </summary>
        Public Function List(ByVal sql As String, ByVal dbcnn As OleDbConnection) As DataTable
            Dim dt As New DataTable
            Dim da As New OleDbDataAdapter(sql, dbcnn)
            da.Fill(dt)
            Return dt
        End Function
        ''' <summary>
        ''' This overload does not enlist the command in a transaction. While one is open on the
        ''' connection, use the overload below.
        ''' </summary>
        Public Sub sqlExecute(ByVal sql As String, ByVal dbcnn As OleDbConnection)
            Dim cmd As New OleDbCommand(sql, dbcnn)
            cmd.ExecuteNonQuery()
        End Sub
        Public Sub sqlExecute(ByVal sql As String, ByVal dbcnn As OleDbConnection, ByVal dbTrans As OleDbTransaction)
            ' Every step of a multi-step write gets the same dbTrans, so one Commit or Rollback
            ' covers them all.
            Dim cmd As New OleDbCommand(sql, dbcnn, dbTrans)
            cmd.ExecuteNonQuery()
        End Sub
    End Class
End Namespace
