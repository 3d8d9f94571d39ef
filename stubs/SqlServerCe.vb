' Replacement for System.Data.SqlServerCe (SQL Server Compact is not to be had here). It hands on to
' Mono.Data.Sqlite: the file named by Data Source is a SQLite file, opened with the path rules of SQL
' CE on Windows. Only what the project calls is here. The password is not checked: SQLite has none.

Namespace System.Data.SqlServerCe
    Public Class SqlCeConnection
        Implements IDisposable

        Friend ReadOnly Inner As SqliteConnection

        Public Sub New(ByVal connectionString As String)
            Dim settings As New Common.DbConnectionStringBuilder With {.ConnectionString = connectionString}
            Inner = New SqliteConnection("Data Source=" & WindowsPath(CStr(settings("Data Source"))) & ";FailIfMissing=True")
        End Sub

        ''' <summary>
        ''' Backslashes become slashes, "X.dll\..\" is climbed out of, and each folder and file name
        ''' is matched ignoring letter case. A name that matches nothing is kept, so the open fails.
        ''' </summary>
        Private Shared Function WindowsPath(ByVal path As String) As String
            Dim full As String = IO.Path.GetFullPath(path.Replace("\"c, "/"c))
            Dim found As String = "/"
            For Each part As String In full.Split(New Char() {"/"c}, StringSplitOptions.RemoveEmptyEntries)
                Dim exact As String = IO.Path.Combine(found, part)
                If Directory.Exists(found) AndAlso Not File.Exists(exact) AndAlso Not Directory.Exists(exact) Then
                    Dim match As String = Directory.GetFileSystemEntries(found).FirstOrDefault(
                        Function(entry) String.Equals(IO.Path.GetFileName(entry), part, StringComparison.OrdinalIgnoreCase))
                    If match IsNot Nothing Then exact = match
                End If
                found = exact
            Next
            Return found
        End Function

        Public Sub Open()
            Inner.Open()
        End Sub

        Public Sub Close()
            Inner.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Inner.Dispose()
        End Sub
    End Class

    Public Class SqlCeCommand
        ' SQL CE answers Information_Schema.Tables; SQLite keeps its tables in sqlite_master.
        Private Shared ReadOnly InformationSchemaTables As New Regex("Information_Schema\.Tables", RegexOptions.IgnoreCase)
        Friend ReadOnly Inner As SqliteCommand
        Public ReadOnly Parameters As SqlCeParameterCollection

        Public Sub New(ByVal commandText As String, ByVal connection As SqlCeConnection)
            Inner = New SqliteCommand(InformationSchemaTables.Replace(commandText,
                "(select name as table_name from sqlite_master where type='table')"), connection.Inner)
            Parameters = New SqlCeParameterCollection(Inner.Parameters)
        End Sub

        Public Function ExecuteNonQuery() As Integer
            Return Inner.ExecuteNonQuery()
        End Function
    End Class

    Public Class SqlCeParameterCollection
        Private ReadOnly inner As SqliteParameterCollection

        Friend Sub New(ByVal inner As SqliteParameterCollection)
            Me.inner = inner
        End Sub

        ''' <summary>
        ''' An empty name binds the value to the next ? marker, in the order of the calls.
        ''' </summary>
        Public Sub AddWithValue(ByVal parameterName As String, ByVal value As Object)
            inner.Add(New SqliteParameter With {.ParameterName = If(parameterName = "", Nothing, parameterName), .Value = value})
        End Sub
    End Class

    Public Class SqlCeDataAdapter
        Private ReadOnly inner As SqliteDataAdapter

        Public Sub New(ByVal selectCommand As SqlCeCommand)
            inner = New SqliteDataAdapter(selectCommand.Inner)
        End Sub

        Public Sub New(ByVal selectCommandText As String, ByVal connection As SqlCeConnection)
            Me.New(New SqlCeCommand(selectCommandText, connection))
        End Sub

        Public Function Fill(ByVal dataSet As DataSet) As Integer
            Return inner.Fill(dataSet)
        End Function
    End Class
End Namespace
