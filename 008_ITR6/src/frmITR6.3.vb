Imports ADODB
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.IO
Partial Public Class frmITR6
    Inherits System.Windows.Forms.Form

    Private Sub Fill_SCH(ByVal TempType As String)
        ' Append mode adds each call's lines after whatever is already in the _Dup file, so call
        ' order sets line order.
        Dim FP As New FileStream(ClientPath & "_Dup", FileMode.Append) 'FileName

        Dim temp_rs As Recordset
        Dim sche_str As String
        Dim SW As StreamWriter = New StreamWriter(FP)
        sche_str = ""
        temp_rs = New Recordset
        ' A client-side cursor is needed so RecordCount gives the real row count rather than -1.
        temp_rs.CursorLocation = CursorLocationEnum.adUseClient
        ' val(num1) sorts rows numerically, so "10" comes after "9" instead of after "1".
        temp_rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = '" & Replace(TempType, "'", "''") & "' order by val(num1)", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If temp_rs.RecordCount > 0 Then
            temp_rs.MoveFirst()
            Do While Not temp_rs.EOF
                SW.WriteLine(temp_rs!txtmem.Value)
                temp_rs.MoveNext()
            Loop
        End If
        temp_rs.Close()
        SW.Close()
    End Sub
    Private Sub Fill_Ori_2019()
        Dim FP As New FileStream(ClientPath & "_Dup", FileMode.Append) 'FileName

        Dim temp_rs As Recordset
        Dim sche_str As String
        Dim SW As StreamWriter = New StreamWriter(FP)
        sche_str = ""
        temp_rs = New Recordset
        temp_rs.CursorLocation = CursorLocationEnum.adUseClient
        temp_rs.Open("select * from ret_1 where code = '" & Replace(Trim(mdMain.Glcode), "'", "''") & "'", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ' When ori_rev is not "1", the receipt and filing date come from ret_1; otherwise they
        ' come from the DATE9 efile row.
        If temp_rs!ori_rev <> "1" Then
            If temp_rs!rev_rect & "" <> "" Then SW.WriteLine("      <ReceiptNo>" & (temp_rs!rev_rect) & "" & "</ReceiptNo>")
            If temp_rs!rev_date & "" <> "" Then SW.WriteLine("      <OrigRetFiledDate>" + JalriviaDate((temp_rs!rev_date) & "") + "</OrigRetFiledDate>")

        Else
            temp_rs.Close()
            temp_rs.Open("select * from efile where code = '" & Replace(Trim(mdMain.Glcode), "'", "''") & "' and type = 'DATE9'", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If temp_rs.RecordCount > 0 Then
                If temp_rs!txt1 & "" <> "" Then SW.WriteLine("      <ReceiptNo>" & (temp_rs!txt1) & "" & "</ReceiptNo>")
                If temp_rs!date2 & "" <> "" Then SW.WriteLine("      <OrigRetFiledDate>" + JalriviaDate((temp_rs!date2) & "") + "</OrigRetFiledDate>")
                ' The notice number is left out when TempRetFileSec is "14".
                If (temp_rs!txt2) & "" <> "" And TempRetFileSec <> "14" Then SW.WriteLine("      <UniqueNumNoticeUs>" & (temp_rs!txt2) & "" & "</UniqueNumNoticeUs>")
                If temp_rs!date1 & "" <> "" Then SW.WriteLine("      <NoticeDateUnderSec>" + JalriviaDate((temp_rs!date1) & "") + "</NoticeDateUnderSec>")
            End If
        End If

        temp_rs.Close()
        SW.Close()
    End Sub

End Class
