' Appends sections of an XML income-tax return to the text file at ClientPath & "_Dup": ScheduleDI
' with its Chapter VI-A deductions and capital-gain utilisation, the expenditure split by GST
' registration, and ScheduleGST turnover by GSTIN. Each method reads efile rows for the client in
' Glcode through the connection con. Every write opens the file in append mode and closes it
' before the next method opens it again, so the order of calls is the order of elements in the
' output. The caller must call these methods in the order the return's schema expects.
Imports System.IO

Partial Public Class frmITR6
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' GenSchDI always writes four DeductionUndChapVIA blocks, three long-term and three short-term
    ''' capital-gain blocks, and their totals. Only some of these figures come from the SCHDI row;
    ''' the rest are fixed at 0.
    ''' </summary>
    Private Sub GenSchDI()
        ' The opening tag is written and its stream closed before any helper runs. Each helper
        ' opens its own append stream on the same file, and that open would fail while this one is
        ' still open.
        Dim DupFS As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim DupSW As New StreamWriter(DupFS)
        Dim rs3 As New ADODB.Recordset
        rs3.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        DupSW.WriteLine("<ScheduleDI>")
        DupSW.Close()
        DupFS.Close()

        ' Glcode is trimmed and its single quotes are doubled before it is placed inside the
        ' quoted literal. Only the first matching row is read.
        rs3.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'SCHDI'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        If rs3.RecordCount > 0 Then
            ' Val reads the leading number of the field text, so "2500" gives 2500 and an empty
            ' field gives 0. The resulting Double is turned back into text for the String
            ' parameters.
            GenSchDI1("80G", Val(rs3.Fields("txt7").Value.ToString()), Val(rs3.Fields("txt8").Value.ToString()))
            GenSchDI1("80GGA", Val(rs3.Fields("txt11").Value.ToString()), Val(rs3.Fields("txt12").Value.ToString()))
            ' 80GGB is written with zero amounts even when a SCHDI row exists.
            GenSchDI1("80GGB", 0, 0)
            GenSchDI1("80GGC", Val(rs3.Fields("txt13").Value.ToString()), Val(rs3.Fields("txt14").Value.ToString()))
            Dim DupFS11 As New FileStream(ClientPath & "_Dup", FileMode.Append)
            Dim DupSW11 As New StreamWriter(DupFS11)
            DupSW11.WriteLine("<TotalEligibleAmount>" & Val(rs3.Fields("txt21").Value.ToString()) & "</TotalEligibleAmount>")
            DupSW11.WriteLine("<TotalDeductionAttribute>" & Val(rs3.Fields("txt22").Value.ToString()) & "</TotalDeductionAttribute>")
            ' This total is always 0 and is not read from any field.
            DupSW11.WriteLine("<TotalDedn10AAInvstmntDtls>0</TotalDedn10AAInvstmntDtls>")
            DupSW11.Close()
            DupFS11.Close()

            ' All three long-term sections are written with zeros. Only their totals, from new5
            ' and new6, come from the row.
            GenSchDI2("54D", 0, 0)
            GenSchDI2("54G", 0, 0)
            GenSchDI2("54GA", 0, 0)

            Dim DupFS1 As New FileStream(ClientPath & "_Dup", FileMode.Append)
            Dim DupSW1 As New StreamWriter(DupFS1)
            DupSW1.WriteLine("<TotalAmountUtilizedCGLTCG>" & Val(rs3.Fields("new5").Value.ToString()) & "</TotalAmountUtilizedCGLTCG>")
            DupSW1.WriteLine("<TotalAmountUtilizedLTCG>" & Val(rs3.Fields("new6").Value.ToString()) & "</TotalAmountUtilizedLTCG>")
            DupSW1.Close()
            DupFS1.Close()

            ' The short-term sections are also zero. Their totals come from a2 and a3.
            GenSchDI3("54D", 0, 0)
            GenSchDI3("54G", 0, 0)
            GenSchDI3("54GA", 0, 0)

            Dim DupFS2 As New FileStream(ClientPath & "_Dup", FileMode.Append)
            Dim DupSW2 As New StreamWriter(DupFS2)
            DupSW2.WriteLine("<TotalAmountUtilizedCGSTCG>" & Val(rs3.Fields("a2").Value.ToString()) & "</TotalAmountUtilizedCGSTCG>")
            DupSW2.WriteLine("<TotalAmountUtilizedSTCG>" & Val(rs3.Fields("a3").Value.ToString()) & "</TotalAmountUtilizedSTCG>")
            DupSW2.Close()
            DupFS2.Close()

        Else

            ' Without a SCHDI row, the same elements are written in the same order with "0", so
            ' the schedule's shape is identical either way.
            GenSchDI1("80G", "0", "0")
            GenSchDI1("80GGA", "0", "0")
            GenSchDI1("80GGB", "0", "0")
            GenSchDI1("80GGC", "0", "0")

            Dim DupFS11 As New FileStream(ClientPath & "_Dup", FileMode.Append)
            Dim DupSW11 As New StreamWriter(DupFS11)
            DupSW11.WriteLine("<TotalEligibleAmount>0</TotalEligibleAmount>")
            DupSW11.WriteLine("<TotalDeductionAttribute>0</TotalDeductionAttribute>")
            DupSW11.WriteLine("<TotalDedn10AAInvstmntDtls>0</TotalDedn10AAInvstmntDtls>")
            DupSW11.Close()
            DupFS11.Close()

            GenSchDI2("54D", "0", "0")
            GenSchDI2("54G", "0", "0")
            GenSchDI2("54GA", "0", "0")

            Dim DupFS1 As New FileStream(ClientPath & "_Dup", FileMode.Append)
            Dim DupSW1 As New StreamWriter(DupFS1)
            DupSW1.WriteLine("<TotalAmountUtilizedCGLTCG>0</TotalAmountUtilizedCGLTCG>")
            DupSW1.WriteLine("<TotalAmountUtilizedLTCG>0</TotalAmountUtilizedLTCG>")
            DupSW1.Close()
            DupFS1.Close()

            GenSchDI3("54D", "0", "0")
            GenSchDI3("54G", "0", "0")
            GenSchDI3("54GA", "0", "0")

            Dim DupFS2 As New FileStream(ClientPath & "_Dup", FileMode.Append)
            Dim DupSW2 As New StreamWriter(DupFS2)
            DupSW2.WriteLine("<TotalAmountUtilizedCGSTCG>0</TotalAmountUtilizedCGSTCG>")
            DupSW2.WriteLine("<TotalAmountUtilizedSTCG>0</TotalAmountUtilizedSTCG>")
            DupSW2.Close()
            DupFS2.Close()

        End If

        ' The closing tag is written last, after the recordset is closed, and ends the schedule.
        rs3.Close()
        Dim DupFSi As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim DupSWi As New StreamWriter(DupFSi)

        DupSWi.WriteLine("</ScheduleDI>")
        DupSWi.Close()
        DupFSi.Close()
    End Sub
    ''' <summary>
    ''' GenSchDI1 writes one DeductionUndChapVIA block with the section name and the two figures
    ''' exactly as passed. No formatting or check is applied.
    ''' </summary>
    Private Sub GenSchDI1(ByVal TempSec As String, ByVal TempFig1 As String, ByVal TempFig2 As String)
        Dim DupFS As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim DupSW As New StreamWriter(DupFS)
        DupSW.WriteLine("<DeductionUndChapVIA>")
        DupSW.WriteLine("<Section>" & TempSec & "</Section>")
        DupSW.WriteLine("<EligibleAmount>" & TempFig1 & "</EligibleAmount>")
        DupSW.WriteLine("<DeductionAttribute>" & TempFig2 & "</DeductionAttribute>")
        DupSW.WriteLine("</DeductionUndChapVIA>")
        ' Closing the StreamWriter also closes the FileStream under it, which releases the file
        ' for the next append.
        DupSW.Close()
    End Sub

    ''' <summary>
    ''' GenSchDI2 writes a LongTermCapitalGain block in the same shape as GenSchDI1.
    ''' </summary>
    Private Sub GenSchDI2(ByVal TempSec As String, ByVal TempFig1 As String, ByVal TempFig2 As String)
        Dim DupFS As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim DupSW As New StreamWriter(DupFS)
        DupSW.WriteLine("<LongTermCapitalGain>")
        DupSW.WriteLine("<Section>" & TempSec & "</Section>")
        DupSW.WriteLine("<AmountUtilizedCG>" & TempFig1 & "</AmountUtilizedCG>")
        DupSW.WriteLine("<AmountUtilized>" & TempFig2 & "</AmountUtilized>")
        DupSW.WriteLine("</LongTermCapitalGain>")
        DupSW.Close()
    End Sub
    ''' <summary>
    ''' GenSchDI3 writes a ShortTermCapitalGain block in the same shape as GenSchDI2.
    ''' </summary>
    Private Sub GenSchDI3(ByVal TempSec As String, ByVal TempFig1 As String, ByVal TempFig2 As String)
        Dim DupFS As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim DupSW As New StreamWriter(DupFS)
        DupSW.WriteLine("<ShortTermCapitalGain>")
        DupSW.WriteLine("<Section>" & TempSec & "</Section>")
        DupSW.WriteLine("<AmountUtilizedCG>" & TempFig1 & "</AmountUtilizedCG>")
        DupSW.WriteLine("<AmountUtilized>" & TempFig2 & "</AmountUtilized>")
        DupSW.WriteLine("</ShortTermCapitalGain>")
        DupSW.Close()
    End Sub
    ''' <summary>
    ''' From 2018: appends the expenditure in respect of entities registered or not registered
    ''' under GST, from the EXPGST efile row (num1 to num6); nothing without that row.
    ''' </summary>
    Private Sub edfunGeneral_EXPGST()
        Dim DupSW As New StreamWriter(New FileStream(ClientPath & "_Dup", FileMode.Append))
        Dim rs3 As New ADODB.Recordset
        ' Tags(i) pairs with field num(i+1): num1 gives ExpRegGSTExemptSupply and num6 gives
        ' TotalExpenditure. The totals are copied from their fields rather than added up here.
        Dim Tags() As String = {"ExpRegGSTExemptSupply", "ExpRegGSTCompScheme", "ExpRegGSTOthers", "TotPaymentRegGST", "ExpUnregGST", "TotalExpenditure"}
        rs3.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Glcode is passed as the query parameter through NewSqlCommand instead of being joined
        ' into the text.
        rs3.Open(NewSqlCommand(con, "select * from efile where code = ? and type = 'EXPGST'", Trim(Glcode)), , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs3.RecordCount > 0 Then
            DupSW.WriteLine("<ExpIndntfdGST>")
            For i As Integer = 0 To 5
                ' Appending "" turns a Null field into an empty string, which Val reads as 0.
                DupSW.WriteLine("<" & Tags(i) & ">" & Val(rs3.Fields("num" & (i + 1)).Value & "") & "</" & Tags(i) & ">")
            Next
            DupSW.WriteLine("</ExpIndntfdGST>")
        End If
        rs3.Close()
        ' The writer is created before the query, so the file is opened and closed even when
        ' nothing is written.
        DupSW.Close()
    End Sub
    ''' <summary>
    ''' From 2018: appends ScheduleGST, the turnover reported for GST, one GSTINDtls for each PRGST
    ''' efile row (txt1 the GSTIN, num1 the turnover) and their total; nothing without rows.
    ''' </summary>
    Private Sub edfunGeneral_PRGST()
        Dim DupSW As New StreamWriter(New FileStream(ClientPath & "_Dup", FileMode.Append))
        Dim rs3 As New ADODB.Recordset
        ' Tot holds the running sum of num1 over all PRGST rows and becomes the schedule total.
        Dim Tot As Double = 0
        rs3.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rs3.Open(NewSqlCommand(con, "select * from efile where code = ? and type = 'PRGST'", Trim(Glcode)), , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs3.RecordCount > 0 Then
            DupSW.WriteLine("<ScheduleGST>")
            Do While Not rs3.EOF
                DupSW.WriteLine("<GSTINDtls>")
                ' The GSTIN is written as trimmed text with no numeric conversion.
                DupSW.WriteLine("<GSTINNo>" & Trim(rs3.Fields("txt1").Value & "") & "</GSTINNo>")
                DupSW.WriteLine("<AmtTurnGrossRcptGSTIN>" & Val(rs3.Fields("num1").Value & "") & "</AmtTurnGrossRcptGSTIN>")
                DupSW.WriteLine("</GSTINDtls>")
                ' The sum uses the same Val value that was written above, so rows of 100000 and
                ' 250000.5 give a total of 350000.5.
                Tot = Tot + Val(rs3.Fields("num1").Value & "")
                rs3.MoveNext()
            Loop
            ' The total is written once, after the last GSTINDtls block, just before the closing
            ' tag.
            DupSW.WriteLine("<TotAmtTurnGrossRcptGSTIN>" & Tot & "</TotAmtTurnGrossRcptGSTIN>")
            DupSW.WriteLine("</ScheduleGST>")
        End If
        rs3.Close()
        DupSW.Close()
    End Sub
End Class
