Imports System.Data.Odbc
''' <summary>
''' A DataTable filled from a query. OpenTable starts afresh (rows and columns), so one instance can
''' be refilled with other select lists; a query that fails leaves the table empty.
''' </summary>
Public Class VallavexTable
    Inherits DataTable
    Public Sub OpenTable(ByVal Qry As String, ByVal Cnn As OdbcConnection)
        Me.Reset()
        Try
            Dim dAdapter As New OdbcDataAdapter(Qry, Cnn)
            dAdapter.Fill(Me)
            dAdapter.Dispose()
        Catch ex As Exception
        End Try
    End Sub
    Public Function Value(ByVal Row As Integer, ByVal Col As String) As Object
        Return Me.Rows(Row).Item(Col)
    End Function
    ''' <summary>Index of the row with this A_Key and A_Type (a schedule from Fill_Schedule), else -1.</summary>
    Public Function Find(ByVal Key As String, ByVal AType As String) As Integer
        For I As Integer = 0 To Me.Rows.Count - 1
            If Trim(Me.Rows(I).Item("A_Key") & "") = Trim(Key) And Trim(Me.Rows(I).Item("A_Type") & "") = Trim(AType) Then Return I
        Next
        Return -1
    End Function
End Class
