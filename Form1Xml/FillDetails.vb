' Copies one bank record from an ADODB recordset into the "bankaccount" table of a DataSet, and
' maps state names to numeric codes. FillBankDetails trims each field of the current row and adds
' one account row. On the first call, signalled by flag 0, it also adds a single "bankaccounts"
' row with id 18, which the account rows point to. The method sets flag to 1, so the caller must
' keep that variable between calls. GetStateCode stands alone and shares no state.
Option Strict Off
Option Explicit On
Public Class FillDetails
    ''' <summary>
    ''' Reads only the recordset's current row and never moves it, so the caller positions rst.
    ''' Returns 1, the same value written back to flag.
    ''' </summary>
    Public Function FillBankDetails(ByRef rst As ADODB.Recordset, ByRef das As DataSet, ByRef flag As Integer) As Integer
        Dim BankDT As New DataTable
        BankDT = das.Tables("bankaccount")
        Dim BankDTs As New DataTable
        BankDTs = das.Tables("bankaccounts")
        Dim NewBankDR As DataRow
        Dim NewBanksDR As DataRow
        If flag = 0 Then
            NewBanksDR = BankDTs.NewRow
            NewBanksDR("bankaccounts_Id") = Val("18")
            NewBanksDR("formno1_id") = Val("67")
            BankDTs.Rows.Add(NewBanksDR)
        End If
        NewBankDR = BankDT.NewRow()
        ' Appending "" turns a Null field into "". The number is kept as text, so leading
        ' zeros stay, and "00123" stays "00123".
        NewBankDR("accountnumber") = Trim(rst.Fields("Bank_No").Value & "")
        ' The match is trimmed and upper-cased, so " saving " gives 10, while "Savings", Null or
        ' any other text gives 11.
        If UCase(Trim((rst.Fields("Bank_Type").Value & ""))) = "SAVING" Then
            NewBankDR("accounttype") = 10
        Else
            NewBankDR("accounttype") = 11
        End If

        ' Only the exact trimmed text "1" gives Y; Null, "0" and "01" all give N.
        If (Trim(rst.Fields("BAnk_ECS").Value & "")) = "1" Then
            NewBankDR("ecsflag") = "Y"
        Else
            NewBankDR("ecsflag") = "N"

        End If
        NewBankDR("micrcode") = Trim(rst.Fields("Bank_MICR").Value & "")
        NewBankDR("branchaddress") = Trim(rst.Fields("Bank_Add1").Value & "")
        NewBankDR("bankname") = Trim(rst.Fields("Bank").Value & "")
        ' Matches the id of the header row added when flag is 0, so each account row links to it.
        NewBankDR("bankaccounts_Id") = Val("18")
        BankDT.Rows.Add(NewBankDR)


        flag = 1

        FillBankDetails = flag
    End Function
    Public Function GetStateCode(ByVal stName As String) As Integer
        'STATE CODES STARTS
        Dim intStateID As Integer
        ' A name that matches no case leaves intStateID at its Integer default, so the function
        ' returns 0. Spelling must match exactly, so "Tamil Nadu" returns 0 while "tamilnadu "
        ' returns 29.
        Select Case Trim(UCase(stName))
            Case "ANDAMAN AND NICOBAR ISLANDS" : intStateID = 1
            Case "ANDHRA PRADESH" : intStateID = 2
            Case "ARUNACHAL PRADESH" : intStateID = 3
            Case "ASSAM" : intStateID = 4
            Case "BIHAR" : intStateID = 5
            Case "CHANDIGARH" : intStateID = 6
            Case "DADRA & NAGAR HAVELI" : intStateID = 7
            Case "DAMAN & DIU" : intStateID = 8
            Case "DELHI" : intStateID = 9
            Case "GOA" : intStateID = 10
            Case "GUJARAT" : intStateID = 11
            Case "HARYANA" : intStateID = 12
            Case "HIMACHAL PRADESH" : intStateID = 13
            Case "JAMMU & KASHMIR" : intStateID = 14
            Case "KARNATAKA" : intStateID = 15
            Case "KERALA" : intStateID = 16
            Case "LAKSHADWEEP" : intStateID = 17
            Case "MADHYA PRADESH" : intStateID = 18
            Case "MAHARASHTRA" : intStateID = 19
            Case "MANIPUR" : intStateID = 20
            Case "MEGHALAYA" : intStateID = 21
            Case "MIZORAM" : intStateID = 22
            Case "NAGALAND" : intStateID = 23
            Case "ORISSA" : intStateID = 24
            Case "PONDICHERRY" : intStateID = 25
            Case "PUNJAB" : intStateID = 26
            Case "RAJASTHAN" : intStateID = 27
            Case "SIKKIM" : intStateID = 28
            Case "TAMILNADU" : intStateID = 29
            Case "TRIPURA" : intStateID = 30
            Case "UTTAR PRADESH" : intStateID = 31
            Case "WESTBENGAL" : intStateID = 32
            Case "CHATTISGARH" : intStateID = 33
            Case "UTTARANCHAL" : intStateID = 34
            Case "JHARKHAND" : intStateID = 35
        End Select

        GetStateCode = intStateID
        'STATE CODES ENDS
    End Function
End Class
