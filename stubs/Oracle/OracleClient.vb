' Stand-in for ODP.NET's client (Oracle.DataAccess.Client), whose native client and Oracle server
' can't be had here. It holds only what Service1 calls and hands each call on to System.Data.Odbc:
' the data source names an ODBC DSN, as a TNS alias names a database; user id and password pass
' through; positional :name markers go to ODBC as ? in order; values go as text for the database
' to convert; a command joins its connection's open transaction.
Imports System.Data.Odbc
Imports System.Text.RegularExpressions

Namespace Oracle.DataAccess.Client

    Public Enum OracleDbType
        Varchar2 = 126
    End Enum

    Public Class OracleConnection
        Implements IDisposable

        Friend ReadOnly Inner As New OdbcConnection
        Friend CurrentTransaction As OdbcTransaction

        Public Property ConnectionString() As String
            Get
                Return Inner.ConnectionString
            End Get
            Set(ByVal value As String)
                Dim source As New Data.Common.DbConnectionStringBuilder()
                source.ConnectionString = value
                Dim odbc As New OdbcConnectionStringBuilder()
                odbc.Dsn = CStr(source("data source"))
                If source.ContainsKey("user id") Then odbc("UID") = source("user id")
                If source.ContainsKey("password") Then odbc("PWD") = source("password")
                Inner.ConnectionString = odbc.ConnectionString
            End Set
        End Property

        Public Sub Open()
            Inner.Open()
        End Sub

        Public Function BeginTransaction() As OracleTransaction
            CurrentTransaction = Inner.BeginTransaction()
            Return New OracleTransaction(Me)
        End Function

        Public Sub Close()
            CurrentTransaction = Nothing
            Inner.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Inner.Dispose()
        End Sub
    End Class

    Public Class OracleTransaction
        Private ReadOnly connection As OracleConnection

        Friend Sub New(ByVal con As OracleConnection)
            connection = con
        End Sub

        Public Sub Commit()
            connection.CurrentTransaction.Commit()
            connection.CurrentTransaction = Nothing
        End Sub

        Public Sub Rollback()
            connection.CurrentTransaction.Rollback()
            connection.CurrentTransaction = Nothing
        End Sub
    End Class

    Public Class OracleCommand
        Implements IDisposable

        Private ReadOnly params As New OracleParameterCollection
        Public Property Connection As OracleConnection
        Public Property CommandText As String
        Public Property FetchSize As Long

        Public ReadOnly Property Parameters() As OracleParameterCollection
            Get
                Return params
            End Get
        End Property

        Public Function ExecuteNonQuery() As Integer
            Using cmd As New OdbcCommand(Regex.Replace(CommandText, ":[A-Za-z_]\w*", "?"), Connection.Inner)
                cmd.Transaction = Connection.CurrentTransaction
                For Each value As String In params.Values
                    cmd.Parameters.Add(New OdbcParameter With {.OdbcType = OdbcType.VarChar, .Value = value})
                Next
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            params.Values.Clear()
        End Sub
    End Class

    Public Class OracleParameterCollection
        Friend ReadOnly Values As New Collections.Generic.List(Of String)

        Public Sub Clear()
            Values.Clear()
        End Sub

        ' Positional binding: only the order of the values counts, as in ODP.NET without BindByName.
        Public Sub Add(ByVal name As String, ByVal type As OracleDbType, ByVal value As Object, ByVal direction As ParameterDirection)
            Values.Add(CStr(value))
        End Sub
    End Class

End Namespace
