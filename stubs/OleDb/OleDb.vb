' Stand-in for System.Data.OleDb, which Mono leaves unimplemented (NotImplementedException), compiled
' into 009 from source (a type in the program's own source is taken before the library's): only
' the members 009's Form1 calls. The Jet connection string's Data Source is opened through
' System.Data.Odbc and the Access driver stand-in, as the ADODB stand-in does (JetSql.vb).
' "?" markers take the parameters in the order they were added.
Namespace Global.System.Data.OleDb
    Public Class OleDbConnection
        Public Property ConnectionString As String = ""
        Friend Odbc As Odbc.OdbcConnection

        Public Sub Open()
            Odbc = New Odbc.OdbcConnection(JetStandIn.JetSql.OdbcConnectionString(ConnectionString))
            Odbc.Open()
        End Sub

        Public Sub Close()
            Odbc.Close()
        End Sub
    End Class

    Public Class OleDbParameterCollection
        Friend ReadOnly Values As New List(Of KeyValuePair(Of String, Object))

        Public Sub AddWithValue(ByVal parameterName As String, ByVal value As Object)
            Values.Add(New KeyValuePair(Of String, Object)(parameterName, value))
        End Sub
    End Class

    Public Class OleDbCommand
        Public Property CommandText As String = ""
        Public Property Connection As OleDbConnection
        Public ReadOnly Property Parameters As New OleDbParameterCollection

        Public Sub New()
        End Sub

        Public Sub New(ByVal cmdText As String, ByVal connection As OleDbConnection)
            CommandText = cmdText
            Me.Connection = connection
        End Sub

        Public Function ExecuteReader() As OleDbDataReader
            Dim c As New Odbc.OdbcCommand(JetStandIn.JetSql.ToSQLite(CommandText), Connection.Odbc)
            For Each p As KeyValuePair(Of String, Object) In Parameters.Values
                c.Parameters.AddWithValue(p.Key, p.Value)
            Next
            Return New OleDbDataReader(c.ExecuteReader())
        End Function
    End Class

    Public Class OleDbDataReader
        Private ReadOnly r As Odbc.OdbcDataReader

        Friend Sub New(ByVal r As Odbc.OdbcDataReader)
            Me.r = r
        End Sub

        Public Function Read() As Boolean
            Return r.Read()
        End Function

        ' The column by name, without regard to case; DBNull.Value for Null.
        Default Public ReadOnly Property Item(ByVal name As String) As Object
            Get
                For i As Integer = 0 To r.FieldCount - 1
                    If String.Equals(r.GetName(i), name, StringComparison.OrdinalIgnoreCase) Then Return r.GetValue(i)
                Next
                Throw New IndexOutOfRangeException(name)
            End Get
        End Property

        Public Sub Close()
            r.Close()
        End Sub
    End Class
End Namespace
