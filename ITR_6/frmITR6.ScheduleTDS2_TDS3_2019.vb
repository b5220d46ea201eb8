' Builds the TDS schedules of an income-tax return as XML text and appends it to the file at
' ClientPath & "_Dup", reading rows from ret_taxes for the current Glcode over the form's shared
' con connection. FillTDS_3_2019 takes only rows whose nat_payment is 'Sale of Property' and
' writes ScheduleTDS3, with the tan column emitted as the buyer or tenant PAN. FillTDS2019 takes
' every other row and writes ScheduleTDS2, with the same column emitted as the deductor TAN. Both
' append to the same file, so the order the caller runs them in decides the order of the schedules
' in the output.
Imports System.Data.SqlClient
Imports ADODB
Imports System.IO
Imports VB = Microsoft.VisualBasic
Partial Public Class frmITR6
    Inherits System.Windows.Forms.Form

    Private Sub FillTDS_3_2019()
        ' Append mode creates the file if it is absent and keeps whatever earlier writers have
        ' already put there.
        Dim nf As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim ns As New StreamWriter(nf)
        Dim rs As ADODB.Recordset = Nothing
        Dim xmlWrite As String
        Dim TotIntIncm As Double
        TotIntIncm = 0

        xmlWrite = ""
        rs = New Recordset
        rs.CursorLocation = CursorLocationEnum.adUseClient
        ' Only rows with a nonzero bank_amt or circle are kept, and single quotes in Glcode are
        ' doubled so they stay inside the SQL literal. A client-side cursor makes RecordCount an
        ' exact count.
        rs.Open("select * from ret_taxes where nat_payment='Sale of Property' and (val(bank_amt & '')<>'0' or val(circle & '')<>'0') and code = '" & Replace(Trim(Glcode), "'", "''") & "' and D_type = 'TDS'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        ' When nothing matches, no ScheduleTDS3 element is written at all, not even an empty
        ' wrapper.
        If rs.RecordCount > 0 Then
            xmlWrite = "<ScheduleTDS3>"
            ns.WriteLine(xmlWrite)
            rs.MoveFirst()
            While Not rs.EOF
                xmlWrite = "<TDS3onOthThanSalDtls>"
                ns.WriteLine(xmlWrite)
                xmlWrite = "<TDSCreditName>" & "S" & "</TDSCreditName>"
                ns.WriteLine(xmlWrite)
                xmlWrite = "<PANOfBuyerTenant>" & rs.Fields("tan").Value & "</PANOfBuyerTenant>"
                ns.WriteLine(xmlWrite)
                ' The brought-forward year and amount appear only when circle is positive.
                If Val(rs.Fields("Circle").Value & "") > 0 Then
                    xmlWrite = "<DeductedYr>" & rs.Fields("year").Value & "" & "</DeductedYr>"
                    ns.WriteLine(xmlWrite)
                    xmlWrite = "<BroughtFwdTDSAmt>" & Val(rs.Fields("Circle").Value & "") & "</BroughtFwdTDSAmt>"
                    ns.WriteLine(xmlWrite)
                End If
                xmlWrite = "<TaxDeductCreditDtls>"
                ns.WriteLine(xmlWrite)
                ' TaxDeductedOwnHands is left out when bank_amt is zero or negative, but
                ' TaxClaimedOwnHands below is always written.
                If Val(rs.Fields("bank_amt").Value & "") > 0 Then
                    xmlWrite = "<TaxDeductedOwnHands>" & Val(rs.Fields("bank_amt").Value & "") & "</TaxDeductedOwnHands>"
                    ns.WriteLine(xmlWrite)
                End If
                xmlWrite = "<TaxClaimedOwnHands>" & Val(rs.Fields("last_amt").Value & "") & "</TaxClaimedOwnHands>"
                ns.WriteLine(xmlWrite)
                ' The schedule total adds up claimed amounts (last_amt), not deducted amounts.
                TotIntIncm = TotIntIncm + Val(rs.Fields("last_amt").Value & "")
                xmlWrite = "</TaxDeductCreditDtls>"
                ns.WriteLine(xmlWrite)
                xmlWrite = "<GrossAmount>" & Val(rs.Fields("amt_recd").Value & "") & "</GrossAmount>"
                ns.WriteLine(xmlWrite)
                If Trim(rs.Fields("s_wift").Value & "") <> "" Then
                    xmlWrite = "<HeadOfIncome>" & rs.Fields("s_wift").Value & "" & "</HeadOfIncome>"
                    ns.WriteLine(xmlWrite)
                End If
                ' Because + and - bind tighter than &, the sum is worked out before it is joined
                ' into the text. For example, circle 500, bank_amt 1000 and last_amt 1200 give 500
                ' + 1000 - 1200 = 300. The result goes negative when the claimed amount is more
                ' than the two sources combined.
                xmlWrite = "<AmtCarriedFwd>" & Val(rs.Fields("Circle").Value & "") + Val(rs.Fields("bank_amt").Value & "") - Val(rs.Fields("last_amt").Value & "") & "</AmtCarriedFwd>"
                ns.WriteLine(xmlWrite)
                xmlWrite = "</TDS3onOthThanSalDtls>"
                ns.WriteLine(xmlWrite)
                rs.MoveNext()
            End While
            ' The total is written once, after every row has been read.
            xmlWrite = "<TotalTDS3OnOthThanSal>" & TotIntIncm & "</TotalTDS3OnOthThanSal>"
            ns.WriteLine(xmlWrite)
            xmlWrite = "</ScheduleTDS3>"
            ns.WriteLine(xmlWrite)
        End If
        ' Closing the writer also closes the FileStream under it, so the appended text is flushed
        ' before the next method opens the file.
        rs.Close()
        ns.Close()
    End Sub
    
    Private Sub FillTDS2019()
        Dim nf As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim ns As New StreamWriter(nf)
        Dim rs As ADODB.Recordset = Nothing
        Dim xmlWrite As String
        Dim TotIntIncm As Double
        TotIntIncm = 0

        xmlWrite = ""
        rs = New Recordset
        rs.CursorLocation = CursorLocationEnum.adUseClient
        ' The filter is the complement of the one in FillTDS_3_2019, so each qualifying TDS row
        ' lands in exactly one of the two schedules.
        rs.Open("select * from ret_taxes where nat_payment<>'Sale of Property' and (val(bank_amt & '')<>'0' or val(circle & '')<>'0') and code = '" & Replace(Trim(Glcode), "'", "''") & "' and D_type = 'TDS'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            xmlWrite = "<ScheduleTDS2>"
            ns.WriteLine(xmlWrite)
            rs.MoveFirst()
            While Not rs.EOF
                xmlWrite = "<TDSOthThanSalaryDtls>"
                ns.WriteLine(xmlWrite)
                xmlWrite = "<TDSCreditName>" & "S" & "</TDSCreditName>"
                ns.WriteLine(xmlWrite)
                ' The same tan column is used here, but it is tagged as the deductor's TAN rather
                ' than a PAN.
                xmlWrite = "<TANOfDeductor>" & rs.Fields("tan").Value & "</TANOfDeductor>"
                ns.WriteLine(xmlWrite)
                If Val(rs.Fields("Circle").Value & "") > 0 Then
                    xmlWrite = "<DeductedYr>" & rs.Fields("year").Value & "" & "</DeductedYr>"
                    ns.WriteLine(xmlWrite)
                    xmlWrite = "<BroughtFwdTDSAmt>" & Val(rs.Fields("Circle").Value & "") & "</BroughtFwdTDSAmt>"
                    ns.WriteLine(xmlWrite)
                End If
                xmlWrite = "<TaxDeductCreditDtls>"
                ns.WriteLine(xmlWrite)
                If Val(rs.Fields("bank_amt").Value & "") > 0 Then
                    xmlWrite = "<TaxDeductedOwnHands>" & Val(rs.Fields("bank_amt").Value & "") & "</TaxDeductedOwnHands>"
                    ns.WriteLine(xmlWrite)
                End If
                xmlWrite = "<TaxClaimedOwnHands>" & Val(rs.Fields("last_amt").Value & "") & "</TaxClaimedOwnHands>"
                ns.WriteLine(xmlWrite)
                ' As in ScheduleTDS3, only last_amt feeds the total.
                TotIntIncm = TotIntIncm + Val(rs.Fields("last_amt").Value & "")
                xmlWrite = "</TaxDeductCreditDtls>"
                ns.WriteLine(xmlWrite)
                xmlWrite = "<GrossAmount>" & Val(rs.Fields("amt_recd").Value & "") & "</GrossAmount>"
                ns.WriteLine(xmlWrite)
                If Trim(rs.Fields("s_wift").Value & "") <> "" Then
                    xmlWrite = "<HeadOfIncome>" & rs.Fields("s_wift").Value & "" & "</HeadOfIncome>"
                    ns.WriteLine(xmlWrite)
                End If
                ' The carried-forward amount is circle plus bank_amt minus last_amt, computed the
                ' same way as in ScheduleTDS3.
                xmlWrite = "<AmtCarriedFwd>" & Val(rs.Fields("Circle").Value & "") + Val(rs.Fields("bank_amt").Value & "") - Val(rs.Fields("last_amt").Value & "") & "</AmtCarriedFwd>"
                ns.WriteLine(xmlWrite)
                xmlWrite = "</TDSOthThanSalaryDtls>"
                ns.WriteLine(xmlWrite)
                rs.MoveNext()
            End While
            ' The closing total uses its own tag name, which is different from the ScheduleTDS3
            ' one.
            xmlWrite = "<TotalTDSonOthThanSals>" & TotIntIncm & "</TotalTDSonOthThanSals>"
            ns.WriteLine(xmlWrite)
            xmlWrite = "</ScheduleTDS2>"
            ns.WriteLine(xmlWrite)
        End If
        rs.Close()
        ns.Close()
    End Sub
 End Class
