' Copies the current record of an ADODB recordset into a new row of the DataSet's "bankaccount"
' table, and maps Indian state names to fixed numeric codes. FillBankDetails uses flag to track
' whether its one "bankaccounts" row already exists. The caller passes 0 on the first call, and
' the method sets flag to 1 and also returns it, so later calls add only detail rows.
Option Strict Off
Option Explicit On
Public Class clshed
    ''' <summary>
    ''' rst must be on a current record, and das must hold both tables, or NewRow is called on
    ''' Nothing and throws.
    ''' </summary>
    Function FillBankDetails(ByRef rst As ADODB.Recordset, ByRef das As DataSet, ByRef flag As Integer) As Integer
        Dim tblbcnew As New DataTable
        tblbcnew = das.Tables("bankaccount")

        Dim tblba As New DataTable
        tblba = das.Tables("bankaccounts")

        Dim rowbtnew As DataRow
        Dim rowba As DataRow

        ' Only the first call adds the "bankaccounts" row. Each detail row carries the same
        ' bankaccounts_Id, so adding this row on every call would repeat it.
        If flag = 0 Then
            rowba = tblba.NewRow
            rowba!bankaccounts_Id = Val("18")
            rowba!formno2_id = Val("67")
            tblba.Rows.Add(rowba)
        End If
        rowbtnew = tblbcnew.NewRow
        ' Appending "" turns a DBNull into an empty string. The number is kept as text, so
        ' "00123" stays "00123".
        rowbtnew!accountnumber = Trim(rst("Bank_No").Value & "")
        ' The test trims and ignores case, so " saving " gives 10. Any other text, including empty
        ' or null, gives 11.
        If UCase(Trim(rst("Bank_Type").Value & "")) = "SAVING" Then
            rowbtnew!accounttype = 10
        Else
            rowbtnew!accounttype = 11
        End If
        ' Only the exact text "1" after trimming gives "Y". Values such as "Y", "true" or null all
        ' give "N".
        If Trim(rst("BAnk_ECS").Value & "") = "1" Then
            rowbtnew!ecsflag = "Y"
        Else
            rowbtnew!ecsflag = "N"
        End If
        rowbtnew!micrcode = Trim(rst("Bank_MICR").Value & "")
        rowbtnew!branchaddress = Trim(rst("Bank_Add1").Value & "")
        rowbtnew!bankname = Trim(rst("Bank").Value & "")
        rowbtnew!bankaccounts_Id = Val("18")
        tblbcnew.Rows.Add(rowbtnew)
        flag = 1
        FillBankDetails = flag
    End Function
    Function GetStateCode(ByVal stName As String) As Integer
        Dim STNO As Integer
        ' Names are trimmed and uppercased, so "  goa" returns 10. Spelling must still match
        ' exactly: "TAMIL NADU" with a space matches no case.
        Select Case Trim(UCase(stName))
            Case "ANDAMAN AND NICOBAR ISLANDS"
                STNO = 1
            Case "ANDHRA PRADESH"
                STNO = 2
            Case "ARUNACHAL PRADESH"
                STNO = 3
            Case "ASSAM"
                STNO = 4
            Case "BIHAR"
                STNO = 5
            Case "CHANDIGARH"
                STNO = 6
            Case "DADRA & NAGAR HAVELI"
                STNO = 7
            Case "DAMAN & DIU"
                STNO = 8
            Case "DELHI"
                STNO = 9
            Case "GOA"
                STNO = 10
            Case "GUJARAT"
                STNO = 11
            Case "HARYANA"
                STNO = 12
            Case "HIMACHAL PRADESH"
                STNO = 13
            Case "JAMMU & KASHMIR"
                STNO = 14
            Case "KARNATAKA"
                STNO = 15
            Case "KERALA"
                STNO = 16
            Case "LAKSHADWEEP"
                STNO = 17
            Case "MADHYA PRADESH"
                STNO = 18
            Case "MAHARASHTRA"
                STNO = 19
            Case "MANIPUR"
                STNO = 20
            Case "MEGHALAYA"
                STNO = 21
            Case "MIZORAM"
                STNO = 22
            Case "NAGALAND"
                STNO = 23
            Case "ORISSA"
                STNO = 24
            Case "PONDICHERRY"
                STNO = 25
            Case "PUNJAB"
                STNO = 26
            Case "RAJASTHAN"
                STNO = 27
            Case "SIKKIM"
                STNO = 28
            Case "TAMILNADU"
                STNO = 29
            Case "TRIPURA"
                STNO = 30
            Case "UTTAR PRADESH"
                STNO = 31
            Case "WESTBENGAL"
                STNO = 32
            Case "CHATTISGARH"
                STNO = 33
            Case "UTTARANCHAL"
                STNO = 34
            Case "JHARKHAND"
                STNO = 35
        End Select
        ' An unmatched name leaves STNO at its Integer default of 0, so callers get 0 for unknown
        ' states.
        Return STNO
    End Function
End Class
