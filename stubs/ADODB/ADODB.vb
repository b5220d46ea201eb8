' Stand-in for ADODB (Microsoft ActiveX Data Objects, a COM library that cannot be had here), used by
' 003, 007, 008 and 010: only the members they call. A Connection opens the .mdb named by the
' "Data Source" of its Jet connection string through System.Data.Odbc and the Access driver
' stand-in (stubs/accessodbc): "Driver={Microsoft Access Driver (*.mdb)};DBQ=<Data Source>".
' The SQL is turned into SQLite's form (JetSql.vb); "?" markers take the Command's parameters in
' order. A Recordset reads all its rows when opened, so RecordCount is the true count whatever
' cursor was asked for. Errors are raised where ADO raises them (no current record, closed object).
Imports System.Data.Odbc

Public Enum CursorTypeEnum
    adOpenDynamic = 2
    adOpenStatic = 3
End Enum

Public Enum LockTypeEnum
    adLockOptimistic = 3
End Enum

Public Enum CursorLocationEnum
    adUseServer = 2
    adUseClient = 3
    adUseClientBatch = 3
End Enum

Public Enum DataTypeEnum
    adVarChar = 200
    adVarWChar = 202
End Enum

Public Enum ParameterDirectionEnum
    adParamInput = 1
End Enum

Public Enum ObjectStateEnum
    adStateClosed = 0
    adStateOpen = 1
End Enum

Public Class Connection
    Public Property ConnectionString As String = ""
    Private cn As OdbcConnection

    Public Sub Open(Optional ByVal ConnectionString As String = "", Optional ByVal UserID As String = "", Optional ByVal Password As String = "", Optional ByVal Options As Integer = -1)
        If cn IsNot Nothing Then Throw New InvalidOperationException("Operation is not allowed when the object is open.")
        If ConnectionString <> "" Then Me.ConnectionString = ConnectionString
        Dim c As New OdbcConnection(JetStandIn.JetSql.OdbcConnectionString(Me.ConnectionString))
        c.Open()
        cn = c
    End Sub

    Public ReadOnly Property State As Integer
        Get
            Return If(cn Is Nothing, ObjectStateEnum.adStateClosed, ObjectStateEnum.adStateOpen)
        End Get
    End Property

    Public Sub Close()
        OdbcConnection.Close()
        cn = Nothing
    End Sub

    Public Sub Execute(ByVal CommandText As String)
        Using c As OdbcCommand = NewCommand(CommandText, New Parameters)
            c.ExecuteNonQuery()
        End Using
    End Sub

    Private ReadOnly Property OdbcConnection As OdbcConnection
        Get
            If cn Is Nothing Then Throw New InvalidOperationException("Operation is not allowed when the object is closed.")
            Return cn
        End Get
    End Property

    Friend Function NewCommand(ByVal sql As String, ByVal params As Parameters) As OdbcCommand
        Dim c As New OdbcCommand(JetStandIn.JetSql.ToSQLite(sql), OdbcConnection)
        For Each p As Parameter In params.List
            c.Parameters.AddWithValue(p.Name, If(p.Value, DBNull.Value))
        Next
        Return c
    End Function
End Class

Public Class Parameter
    Public Property Name As String
    Public Property Type As DataTypeEnum
    Public Property Direction As ParameterDirectionEnum
    Public Property Size As Integer
    Public Property Value As Object
End Class

Public Class Parameters
    Friend ReadOnly List As New List(Of Parameter)

    Public Sub Append(ByVal Object1 As Parameter)
        List.Add(Object1)
    End Sub
End Class

Public Class Command
    Public Property ActiveConnection As Connection
    Public Property CommandText As String = ""
    Public ReadOnly Property Parameters As New Parameters

    Public Function CreateParameter(Optional ByVal Name As String = "", Optional ByVal Type As DataTypeEnum = DataTypeEnum.adVarWChar, Optional ByVal Direction As ParameterDirectionEnum = ParameterDirectionEnum.adParamInput, Optional ByVal Size As Integer = 0, Optional ByVal Value As Object = Nothing) As Parameter
        Return New Parameter With {.Name = Name, .Type = Type, .Direction = Direction, .Size = Size, .Value = Value}
    End Function

    Public Sub Execute()
        Using c As OdbcCommand = ActiveConnection.NewCommand(CommandText, Parameters)
            c.ExecuteNonQuery()
        End Using
    End Sub
End Class

Public Class Recordset
    Private names As String()
    Private rows As List(Of Object())
    Private pos As Integer
    Public Property CursorLocation As Integer = CursorLocationEnum.adUseServer
    Public ReadOnly Property Fields As Fields

    Public Sub New()
        Fields = New Fields(Me)
    End Sub

    ' Source is SQL text run on ActiveConnection, or a Command (ActiveConnection then omitted).
    Public Sub Open(Optional ByVal Source As Object = Nothing, Optional ByVal ActiveConnection As Object = Nothing, Optional ByVal CursorType As Integer = -1, Optional ByVal LockType As Integer = -1, Optional ByVal Options As Integer = -1)
        If rows IsNot Nothing Then Throw New InvalidOperationException("Operation is not allowed when the object is open.")
        Dim cmd As Command = TryCast(Source, Command)
        If cmd Is Nothing Then
            cmd = New Command With {.ActiveConnection = CType(ActiveConnection, Connection), .CommandText = CStr(Source)}
        End If
        Using c As OdbcCommand = cmd.ActiveConnection.NewCommand(cmd.CommandText, cmd.Parameters), r As OdbcDataReader = c.ExecuteReader()
            Dim n(r.FieldCount - 1) As String
            For i As Integer = 0 To r.FieldCount - 1
                n(i) = r.GetName(i)
            Next
            Dim list As New List(Of Object())
            While r.Read()
                Dim row(r.FieldCount - 1) As Object
                r.GetValues(row)
                list.Add(row)
            End While
            names = n
            rows = list
            pos = 0
        End Using
    End Sub

    Public ReadOnly Property State As Integer
        Get
            Return If(rows Is Nothing, ObjectStateEnum.adStateClosed, ObjectStateEnum.adStateOpen)
        End Get
    End Property

    Public Sub Close()
        OpenRows()
        rows = Nothing
        names = Nothing
    End Sub

    Public ReadOnly Property RecordCount As Integer
        Get
            Return OpenRows().Count
        End Get
    End Property

    Public ReadOnly Property EOF As Boolean
        Get
            Return pos >= OpenRows().Count
        End Get
    End Property

    Public Sub MoveFirst()
        If OpenRows().Count = 0 Then Throw NoCurrentRecord()
        pos = 0
    End Sub

    Public Sub MoveLast()
        If OpenRows().Count = 0 Then Throw NoCurrentRecord()
        pos = rows.Count - 1
    End Sub

    Public Sub MoveNext()
        If EOF Then Throw NoCurrentRecord()
        pos += 1
    End Sub

    Public Sub MovePrevious()
        If pos = 0 Then Throw NoCurrentRecord()
        pos -= 1
    End Sub

    ' rs("name") and rs!name
    Default Public ReadOnly Property Item(ByVal Index As Object) As Field
        Get
            Return Fields(Index)
        End Get
    End Property

    Friend ReadOnly Property ColumnNames As String()
        Get
            OpenRows()
            Return names
        End Get
    End Property

    Friend ReadOnly Property CurrentValue(ByVal column As Integer) As Object
        Get
            If EOF Then Throw NoCurrentRecord()
            Return rows(pos)(column)
        End Get
    End Property

    Private Function OpenRows() As List(Of Object())
        If rows Is Nothing Then Throw New InvalidOperationException("Operation is not allowed when the object is closed.")
        Return rows
    End Function

    Private Shared Function NoCurrentRecord() As Exception
        Return New InvalidOperationException("Either BOF or EOF is True, or the current record has been deleted. Requested operation requires a current record.")
    End Function
End Class

Public Class Fields
    Private ReadOnly rs As Recordset

    Friend Sub New(ByVal rs As Recordset)
        Me.rs = rs
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return rs.ColumnNames.Length
        End Get
    End Property

    ' By position (0-based) or by name, the name compared without regard to case.
    Default Public ReadOnly Property Item(ByVal Index As Object) As Field
        Get
            Dim names As String() = rs.ColumnNames
            Dim i As Integer
            If TypeOf Index Is String Then
                i = Array.FindIndex(names, Function(n) String.Equals(n, CStr(Index), StringComparison.OrdinalIgnoreCase))
            Else
                i = CInt(Index)
            End If
            If i < 0 OrElse i >= names.Length Then Throw New IndexOutOfRangeException("Item cannot be found in the collection corresponding to the requested name or ordinal.")
            Return New Field(rs, i)
        End Get
    End Property
End Class

Public Class Field
    Private ReadOnly rs As Recordset
    Private ReadOnly column As Integer

    Friend Sub New(ByVal rs As Recordset, ByVal column As Integer)
        Me.rs = rs
        Me.column = column
    End Sub

    Public ReadOnly Property Name As String
        Get
            Return rs.ColumnNames(column)
        End Get
    End Property

    ' DBNull.Value for Null.
    Public ReadOnly Property Value As Object
        Get
            Return rs.CurrentValue(column)
        End Get
    End Property

    ' rs!name used as its value: joined with &, compared with text.
    Public Shared Operator &(ByVal f As Field, ByVal s As String) As String
        Return f.Value & s
    End Operator

    Public Shared Operator &(ByVal s As String, ByVal f As Field) As String
        Return s & f.Value
    End Operator

    Public Shared Operator =(ByVal f As Field, ByVal s As String) As Boolean
        Return f.Value & "" = s
    End Operator

    Public Shared Operator <>(ByVal f As Field, ByVal s As String) As Boolean
        Return f.Value & "" <> s
    End Operator

    Public Shared Widening Operator CType(ByVal f As Field) As String
        Return f.Value & ""
    End Operator
End Class
