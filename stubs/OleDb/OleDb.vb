' Stand-in for the OLE DB data provider (System.Data.OleDb), which Mono does not implement.
' It holds only the types and members DBEngine calls and hands each call on to System.Data.Odbc,
' as OLE DB's MSDASQL provider does with ODBC: the Provider=... part of the connection string is
' dropped and the rest goes to the ODBC driver manager. ODBC errors come back as OleDbException.
Imports System.Data.Odbc

Namespace System.Data.OleDb

    Friend Module OdbcRelay
        ''' <summary>Runs an ODBC call; its error comes back as an OleDbException.</summary>
        Friend Function Relay(Of T)(ByVal odbcCall As Func(Of T)) As T
            Try
                Return odbcCall()
            Catch ex As OdbcException
                Throw New OleDbException(ex)
            End Try
        End Function

        Friend Sub Relay(ByVal odbcCall As Action)
            Relay(Function()
                      odbcCall()
                      Return 0
                  End Function)
        End Sub
    End Module

    Public Class OleDbConnection
        Friend ReadOnly Inner As New OdbcConnection

        Public Property ConnectionString() As String
            Get
                Return Inner.ConnectionString
            End Get
            Set(ByVal value As String)
                ' Setting Nothing throws here at Split, where the real OleDbConnection accepts it;
                ' the getter returns the string without its Provider part, where the real one
                ' returns it with the provider.
                Dim parts As New Collections.Generic.List(Of String)
                For Each part As String In value.Split(";"c)
                    If Not part.Trim().StartsWith("Provider=", StringComparison.OrdinalIgnoreCase) Then parts.Add(part)
                Next
                Inner.ConnectionString = String.Join(";", parts.ToArray())
            End Set
        End Property

        Public Sub Open()
            Relay(Sub() Inner.Open())
        End Sub

        Public Sub Close()
            Inner.Close()
        End Sub

        Public Function BeginTransaction() As OleDbTransaction
            Return Relay(Function() New OleDbTransaction(Inner.BeginTransaction()))
        End Function
    End Class

    Public Class OleDbTransaction
        Friend ReadOnly Inner As OdbcTransaction

        Friend Sub New(ByVal transaction As OdbcTransaction)
            Inner = transaction
        End Sub

        Public Sub Commit()
            Relay(Sub() Inner.Commit())
        End Sub

        Public Sub Rollback()
            Relay(Sub() Inner.Rollback())
        End Sub
    End Class

    Public Class OleDbCommand
        Private ReadOnly inner As OdbcCommand

        Public Sub New(ByVal cmdText As String, ByVal connection As OleDbConnection)
            inner = New OdbcCommand(cmdText, connection.Inner)
        End Sub

        Public WriteOnly Property Transaction() As OleDbTransaction
            Set(ByVal value As OleDbTransaction)
                ' Nothing throws here at value.Inner, where the real OleDbCommand.Transaction
                ' accepts Nothing to run outside a transaction; the real property can also be
                ' read.
                inner.Transaction = value.Inner
            End Set
        End Property

        Public Function ExecuteNonQuery() As Integer
            Return Relay(Function() inner.ExecuteNonQuery())
        End Function

        Public Function ExecuteReader() As OleDbDataReader
            Return Relay(Function() New OleDbDataReader(inner.ExecuteReader()))
        End Function
    End Class

    Public Class OleDbDataReader
        Private ReadOnly inner As OdbcDataReader

        Friend Sub New(ByVal reader As OdbcDataReader)
            inner = reader
        End Sub

        Public Function Read() As Boolean
            Return Relay(Function() inner.Read())
        End Function

        Public Sub Close()
            inner.Close()
        End Sub

        Public Function GetString(ByVal ordinal As Integer) As String
            Return inner.GetString(ordinal)
        End Function

        Public Function GetValue(ByVal ordinal As Integer) As Object
            Return inner.GetValue(ordinal)
        End Function

        Public Function GetDateTime(ByVal ordinal As Integer) As Date
            Return inner.GetDateTime(ordinal)
        End Function

        Public Function IsDBNull(ByVal ordinal As Integer) As Boolean
            Return inner.IsDBNull(ordinal)
        End Function
    End Class

    Public Class OleDbException
        Inherits Exception

        Private ReadOnly errorList As New Collections.Generic.List(Of OleDbError)

        Friend Sub New(ByVal ex As OdbcException)
            MyBase.New(ex.Message, ex)
            For Each e As OdbcError In ex.Errors
                errorList.Add(New OleDbError(e))
            Next
        End Sub

        Public ReadOnly Property Errors() As Collections.Generic.IList(Of OleDbError)
            Get
                Return errorList
            End Get
        End Property
    End Class

    Public Class OleDbError
        Public ReadOnly Message As String
        Public ReadOnly NativeError As Integer
        Public ReadOnly Source As String
        Public ReadOnly SQLState As String

        Friend Sub New(ByVal e As OdbcError)
            Message = e.Message
            NativeError = e.NativeError
            Source = e.Source
            SQLState = e.SQLState
        End Sub
    End Class

End Namespace
