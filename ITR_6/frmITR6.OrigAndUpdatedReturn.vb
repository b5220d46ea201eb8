' Appends XML fragments of an ITR-6 return to the file at ClientPath plus "_Dup". Each method
' opens that file for appending, writes its elements and closes it, so the order in which the
' methods are called sets the order of the elements in the file. The data comes from ret_1 and
' efile rows picked by the trimmed Glcode over the shared connection con. Fill_SCH copies stored
' schedule text, Fill_Ori_2019 writes earlier-return and notice details, and the FillUp_Ret
' methods write the updated-return parts.
Imports ADODB
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.IO
Partial Public Class frmITR6
    Inherits System.Windows.Forms.Form

    Private Sub Fill_SCH(ByVal TempType As String)
        ' Append mode creates the file if it is missing and writes after what earlier calls left
        ' there.
        Dim FP As New FileStream(ClientPath & "_Dup", FileMode.Append) 'FileName

        Dim temp_rs As Recordset
        Dim sche_str As String
        Dim SW As StreamWriter = New StreamWriter(FP)
        sche_str = ""
        temp_rs = New Recordset
        Try
        ' A client-side cursor makes RecordCount give the real row count, which the check below
        ' depends on.
        temp_rs.CursorLocation = CursorLocationEnum.adUseClient
        ' Apostrophes in the code and the type are doubled so they stay inside the SQL literals.
        ' Rows come back by the numeric value of num1, so "10" sorts after "9" rather than after
        ' "1".
        temp_rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = '" & Replace(TempType, "'", "''") & "' order by val(num1)", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If temp_rs.RecordCount > 0 Then
            temp_rs.MoveFirst()
            Do While Not temp_rs.EOF
                ' Each txtmem value is written as stored, one line per row, with no tags added and
                ' no escaping.
                SW.WriteLine(temp_rs!txtmem.Value)
                temp_rs.MoveNext()
            Loop
        End If
        Finally
            ' The recordset is closed only if it was opened. Closing the writer flushes it and
            ' releases the file, even when the query throws.
            If temp_rs.State <> ObjectStateEnum.adStateClosed Then temp_rs.Close()
            SW.Close()
        End Try
    End Sub
    Private Sub Fill_Ori_2019()
        Dim FP As New FileStream(ClientPath & "_Dup", FileMode.Append) 'FileName

        Dim temp_rs As Recordset
        Dim sche_str As String
        Dim SW As StreamWriter = New StreamWriter(FP)
        sche_str = ""
        temp_rs = New Recordset
        Try
        temp_rs.CursorLocation = CursorLocationEnum.adUseClient
        temp_rs.Open("select * from ret_1 where code = '" & Replace(Trim(mdMain.Glcode), "'", "''") & "'", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ' Appending "" turns a Null field into an empty string. The ret_1 receipt is used only
        ' when the row exists and ori_rev is not "1", so a Null ori_rev still takes this branch.
        If temp_rs.RecordCount > 0 AndAlso temp_rs!ori_rev & "" <> "1" Then
            If temp_rs!rev_rect & "" <> "" Then SW.WriteLine("      <ReceiptNo>" & (temp_rs!rev_rect) & "" & "</ReceiptNo>")
            If temp_rs!rev_date & "" <> "" Then SW.WriteLine("      <OrigRetFiledDate>" + JalriviaDate((temp_rs!rev_date) & "") + "</OrigRetFiledDate>")

        Else
            ' The same recordset is reused, so it must be closed before it is opened again.
            temp_rs.Close()
            temp_rs.Open("select * from efile where code = '" & Replace(Trim(mdMain.Glcode), "'", "''") & "' and type = 'DATE9'", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If temp_rs.RecordCount > 0 Then
                If temp_rs!txt1 & "" <> "" Then SW.WriteLine("      <ReceiptNo>" & (temp_rs!txt1) & "" & "</ReceiptNo>")
                If temp_rs!date2 & "" <> "" Then SW.WriteLine("      <OrigRetFiledDate>" + JalriviaDate((temp_rs!date2) & "") + "</OrigRetFiledDate>")
                ' The notice number is left out when TempRetFileSec is "14". The notice date below
                ' is still written.
                If (temp_rs!txt2) & "" <> "" And TempRetFileSec <> "14" Then SW.WriteLine("      <UniqueNumNoticeUs>" & (temp_rs!txt2) & "" & "</UniqueNumNoticeUs>")
                If temp_rs!date1 & "" <> "" Then SW.WriteLine("      <NoticeDateUnderSec>" + JalriviaDate((temp_rs!date1) & "") + "</NoticeDateUnderSec>")
            End If
        End If

        Finally
            If temp_rs.State <> ObjectStateEnum.adStateClosed Then temp_rs.Close()
            SW.Close()
        End Try
    End Sub

    ''' <summary>
    ''' For an updated return (section 139(8A), TempRetFileSec "21"): appends PartA_139_8A with the
    ''' PAN from ret_1, the earlier return from the DATE9 efile row (txt1 receipt, date2 filed on)
    ''' and the reason and period from the UPDRET efile row (txt1, txt2).
    ''' </summary>
    Private Sub FillUp_Ret1()
        Dim SW As New StreamWriter(New FileStream(ClientPath & "_Dup", FileMode.Append))
        Dim temp_rs As New Recordset
        temp_rs.CursorLocation = CursorLocationEnum.adUseClient
        SW.WriteLine("<PartA_139_8A>")
        temp_rs.Open(NewSqlCommand(con, "select pan from ret_1 where code = ?", Trim(Glcode)), , CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        ' Without a ret_1 row the PAN element is skipped, but the enclosing PartA_139_8A element
        ' is still written.
        If temp_rs.RecordCount > 0 Then SW.WriteLine("<PAN>" & Trim(temp_rs("pan").Value & "") & "</PAN>")
        temp_rs.Close()
        ' Only the first four characters of GlYear are used. For example, "2023-24" gives "2023".
        SW.WriteLine("<AssessmentYear>" & Mid(GlYear, 1, 4) & "</AssessmentYear>")
        temp_rs.Open(NewSqlCommand(con, "select * from efile where code = ? and type = 'DATE9'", Trim(Glcode)), , CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        ' The Y answer needs a DATE9 row with a non-blank receipt. The filing date is then written
        ' even if date2 is blank.
        If temp_rs.RecordCount > 0 AndAlso temp_rs("txt1").Value & "" <> "" Then
            SW.WriteLine("<PreviouslyFiledForThisAY>Y</PreviouslyFiledForThisAY>")
            SW.WriteLine("<ReceiptNo>" & temp_rs("txt1").Value & "" & "</ReceiptNo>")
            SW.WriteLine("<OrigRetFiledDate>" & JalriviaDate(temp_rs("date2").Value & "") & "</OrigRetFiledDate>")
        Else
            SW.WriteLine("<PreviouslyFiledForThisAY>N</PreviouslyFiledForThisAY>")
        End If
        temp_rs.Close()
        temp_rs.Open(NewSqlCommand(con, "select * from efile where code = ? and type = 'UPDRET'", Trim(Glcode)), , CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If temp_rs.RecordCount > 0 Then
            SW.WriteLine("<LaidOutIn>" & temp_rs("txt1").Value & "" & "</LaidOutIn>")
            SW.WriteLine("<UpdatedReturnDuringPeriod>" & temp_rs("txt2").Value & "" & "</UpdatedReturnDuringPeriod>")
        End If
        temp_rs.Close()
        ' The form named here is always ITR6.
        SW.WriteLine("<ITRFormUpdatingInc>ITR6</ITRFormUpdatingInc>")
        SW.WriteLine("</PartA_139_8A>")
        SW.Close()
    End Sub

    ''' <summary>
    ''' For an updated return: appends PartB-ATI, the additional tax on the updated income, from the
    ''' figures num1 to num8 of the UPDRET efile row (nothing without that row).
    ''' </summary>
    Private Sub FillUp_Ret2()
        Dim SW As New StreamWriter(New FileStream(ClientPath & "_Dup", FileMode.Append))
        Dim temp_rs As New Recordset
        ' Tags(i) pairs with the column num(i+1), so the order of the tags must follow num1 to
        ' num8.
        Dim Tags() As String = {"TotIncAsPerLastReturn", "TotIncUpdatedReturn", "AddIncUpdatedReturn", "TaxPayableUpdatedReturn", "TaxPaidLastReturn", "AddTaxPayable", "AddTaxUs140B", "NetPayable"}
        temp_rs.CursorLocation = CursorLocationEnum.adUseClient
        temp_rs.Open(NewSqlCommand(con, "select * from efile where code = ? and type = 'UPDRET'", Trim(Glcode)), , CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If temp_rs.RecordCount > 0 Then
            SW.WriteLine("<PartB-ATI>")
            For i As Integer = 0 To 7
                ' Val turns a Null or blank field into 0 and keeps only leading digits. For
                ' example, with i = 2, a num3 value of "1500" is written as AddIncUpdatedReturn
                ' 1500.
                SW.WriteLine("<" & Tags(i) & ">" & Val(temp_rs("num" & (i + 1)).Value & "") & "</" & Tags(i) & ">")
            Next
            SW.WriteLine("</PartB-ATI>")
        End If
        temp_rs.Close()
        SW.Close()
    End Sub

End Class
