Namespace Global.SqlDB
    ''' <summary>
    ''' One SQL CE database file. The values in SqlParameters are bound in order to the ? markers of
    ''' the next statement and cleared after every call.
    ''' </summary>
    Public Class DbClass
        Implements IDisposable

        ''' <summary>
        ''' Filled by callers just before QueryInterfacePara or ExecSQLPara. Both clear it in
        ''' Finally on success and on failure alike, so values never carry over to the next
        ''' statement. ExecSQLPara with bindParameters False ignores the values but still clears
        ''' them.
        ''' </summary>
        Public SqlParameters As New List(Of Object)
        ''' <summary>
        ''' Nothing until DbLogin succeeds, and again after Dispose or a failed login. A command
        ''' built on Nothing fails inside the callers' Try, so they return False instead of
        ''' throwing.
        ''' </summary>
        Private conn As SqlCeConnection = Nothing

        '打开数据库文件，打不开时返回False
        Public Function DbLogin(ByVal path As String, ByVal password As String) As Boolean
            ' Closing any earlier connection first means one DbClass holds at most one open file.
            ' A failed login therefore also drops the connection that was open before it.
            Dispose()
            Try
                conn = New SqlCeConnection("Data Source=" & path & ";password=" & password)
                conn.Open()
                Return True
            Catch ex As Exception
                Trace.WriteLine("打开数据库出错: " & path & " " & ex.Message)
                ' Reset so a connection that failed to open is never used by later calls.
                conn = Nothing
                Return False
            End Try
        End Function

        ''' <summary>
        ''' ds is replaced by a new DataSet on success and set to Nothing on failure. Callers must
        ''' check the result before reading ds.Tables(0). Parameters are always bound here. An empty
        ''' errMsg makes a failure silent.
        ''' </summary>
        Public Function QueryInterfacePara(ByVal sql As String, ByRef ds As DataSet, Optional ByVal errMsg As String = "") As Boolean
            Try
                Dim adapter As New SqlCeDataAdapter(NewCommand(sql, True))
                ds = New DataSet
                adapter.Fill(ds)
                Return True
            Catch ex As Exception
                If Not String.IsNullOrEmpty(errMsg) Then Trace.WriteLine(errMsg & ": " & ex.Message)
                ds = Nothing
                Return False
            Finally
                ' Finally also runs after Return, so the list is emptied on both paths.
                SqlParameters.Clear()
            End Try
        End Function

        Public Function ExecSQLPara(ByVal sql As String, ByVal bindParameters As Boolean, Optional ByVal errMsg As String = "") As Boolean
            Try
                NewCommand(sql, bindParameters).ExecuteNonQuery()
                Return True
            Catch ex As Exception
                If Not String.IsNullOrEmpty(errMsg) Then Trace.WriteLine(errMsg & ": " & ex.Message)
                Return False
            Finally
                SqlParameters.Clear()
            End Try
        End Function

        Private Function NewCommand(ByVal sql As String, ByVal bindParameters As Boolean) As SqlCeCommand
            Dim cmd As New SqlCeCommand(sql, conn)
            If bindParameters Then
                For Each value As Object In SqlParameters
                    ' An empty name makes each value positional, so the order of SqlParameters
                    ' must match the order of the ? markers.
                    cmd.Parameters.AddWithValue("", value)
                Next
            End If
            Return cmd
        End Function

        ''' <summary>
        ''' A second call does nothing, because conn is already Nothing.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            If conn IsNot Nothing Then
                conn.Close()
                conn = Nothing
            End If
        End Sub
    End Class
End Namespace
