Option Strict Off
Option Explicit On
Imports System.Data.odbc
''' <summary>
''' Builds one INSERT or UPDATE statement column by column and runs it on an ODBC connection. Call
''' AddNew or Edit first to choose the mode and clear earlier fields. Then call Fields once per
''' column, and finally call Save.
''' </summary>
Public Class clsSave
    Public TableName As String
    Dim strFields As String
    Dim strValues As String
    Dim Fcount As Integer
    ''' <summary>
    ''' A value of 1 means insert and 2 means update. Any other value, including the initial 0,
    ''' leaves Save and Alter with an empty command text.
    ''' </summary>
    Dim dbState As Integer
    Public DeleteCriteria As String

    Public Sub AddNew()
        strFields = ""
        strValues = ""
        Fcount = 0
        dbState = 1
    End Sub
    Public Sub Edit()
        strFields = ""
        strValues = ""
        Fcount = 0
        dbState = 2
    End Sub
    ''' <summary>
    ''' Values are appended exactly as given, so callers pass ready SQL literals. In insert mode,
    ''' Fields("a","1") followed by Fields("b","'x'") gives the list "a,b" with values "1,'x'". In
    ''' edit mode the same calls give "a=1,b='x'".
    ''' </summary>
    Public Sub Fields(ByVal Fields As String, ByVal Vnewvalue As String)
        If dbState = 1 Then
            Fcount = Fcount + 1
            strFields = strFields & IIf(Fcount = 1, "", ",") & Fields
            strValues = strValues & IIf(Fcount = 1, "", ",") & Vnewvalue
        End If
        If dbState = 2 Then
            Fcount = Fcount + 1
            strFields = strFields & IIf(Fcount = 1, "", ",") & Fields & "=" & Vnewvalue
        End If
    End Sub
    Public Sub Save(ByVal cnn As Odbc.OdbcConnection)
        Dim strQuery As String = ""
        Dim Com As New Odbc.OdbcCommand

        If dbState = 1 Then
            strQuery = "Insert Into " & TableName & "(" & strFields & ")Values(" & strValues & ")"
        End If
        If dbState = 2 Then
            ' DeleteCriteria is appended as it stands, so it has to carry its own WHERE keyword.
            ' If it is empty, the update applies to every row of the table.
            strQuery = "Update " & TableName & " Set " & strFields & " " & DeleteCriteria
        End If
        Com.Connection = cnn
        Com.CommandText = strQuery
        Com.ExecuteNonQuery()
    End Sub
    ''' <summary>
    ''' The mode set by AddNew or Edit is reused here. Insert mode adds a new column, and edit mode
    ''' changes the type of an existing column.
    ''' </summary>
    Public Sub Alter(ByVal fldName As String, ByVal NewType As String, ByVal cnn As Odbc.OdbcConnection)
        Dim strQuery As String = ""
        Dim Com As New Odbc.OdbcCommand

        If dbState = 1 Then
            strQuery = "Alter Table " & TableName & " Add " & fldName & " " & NewType
        End If
        If dbState = 2 Then
            strQuery = "Alter Table " & TableName & " Alter Column " & fldName & " " & NewType
        End If
        Com.Connection = cnn
        Com.CommandText = strQuery
        Com.ExecuteNonQuery()
    End Sub

End Class
