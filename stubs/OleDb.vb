' Stand-in for System.Data.OleDb, which Mono does not implement: the OLE DB classes that DRALAVO and
' SIMSample use, with only the members they call, handing on to MySqlConnector and the MariaDB server
' that stubs/start-db.sh starts in place of SQLOLEDB and SQL Server.
Imports System.Text.RegularExpressions
Imports MySqlConnector

Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Friend ReadOnly Connection As New MySqlConnection

        Public Property ConnectionString() As String
            Get
                Return Connection.ConnectionString
            End Get
            Set(ByVal Value As String)
                ' MySqlConnector knows no Provider keyword.
                Connection.ConnectionString = Regex.Replace(Value, "(^|;)\s*Provider\s*=[^;]*", "", RegexOptions.IgnoreCase)
            End Set
        End Property

        Public Sub Open()
            Connection.Open()
        End Sub

        Public Sub Close()
            Connection.Close()
        End Sub

        Public Function BeginTransaction() As OleDbTransaction
            Return New OleDbTransaction(Connection.BeginTransaction())
        End Function
    End Class

    Public Class OleDbTransaction
        Friend ReadOnly Transaction As MySqlTransaction

        Friend Sub New(ByVal Transaction As MySqlTransaction)
            Me.Transaction = Transaction
        End Sub

        Public Sub Commit()
            Transaction.Commit()
        End Sub

        Public Sub Rollback()
            Transaction.Rollback()
        End Sub
    End Class

    Public Class OleDbParameter
        Public ParameterName As String
        Public Value As Object

        Public Sub New(ByVal Name As String, ByVal Value As Object)
            ParameterName = Name
            Me.Value = Value
        End Sub
    End Class

    Public Class OleDbParameterCollection
        Inherits List(Of OleDbParameter)

        Public Sub AddWithValue(ByVal Name As String, ByVal Value As Object)
            Add(New OleDbParameter(Name, Value))
        End Sub
    End Class

    Public Class OleDbCommand
        Public Connection As OleDbConnection
        Public CommandText As String
        Public Transaction As OleDbTransaction
        Public ReadOnly Parameters As New OleDbParameterCollection

        Friend Function Prepared() As MySqlCommand
            ' SQL Server's two-argument isnull is MariaDB's ifnull.
            Dim Cmd As New MySqlCommand(Regex.Replace(CommandText, "\bisnull\s*\(", "ifnull(", RegexOptions.IgnoreCase), Connection.Connection)
            ' A committed or rolled back transaction has no connection left and is not handed on.
            If Transaction IsNot Nothing AndAlso Transaction.Transaction.Connection IsNot Nothing Then Cmd.Transaction = Transaction.Transaction
            ' Unnamed parameters bind to the ? placeholders by position, as in OLE DB.
            For Each P As OleDbParameter In Parameters
                Cmd.Parameters.Add(New MySqlParameter With {.Value = P.Value})
            Next
            Return Cmd
        End Function

        Public Function ExecuteScalar() As Object
            Using Cmd As MySqlCommand = Prepared()
                Return Cmd.ExecuteScalar()
            End Using
        End Function

        Public Function ExecuteNonQuery() As Integer
            Using Cmd As MySqlCommand = Prepared()
                Return Cmd.ExecuteNonQuery()
            End Using
        End Function
    End Class

    Public Class OleDbDataAdapter
        Public SelectCommand As OleDbCommand

        Public Function Fill(ByVal Table As DataTable) As Integer
            Using Adapter As New MySqlDataAdapter(SelectCommand.Prepared())
                Return Adapter.Fill(Table)
            End Using
        End Function
    End Class

    Public Class OleDbDataReader
    End Class

End Namespace
