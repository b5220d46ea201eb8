' Builds parts of the return's XML by appending text to the file at ClientPath with "_Dup" added,
' so the caller's order of calls sets the element order in the output. Every method here except
' FillExDet opens that file for append and closes its writer before returning. Data comes from ADO
' recordsets over the shared connection con, filtered by the client code Glcode, and from ds for
' raw materials. The first four characters of GlYear decide which bank elements appear. The two
' edfunGeneral_H methods copy house-property blocks from the file at ClientPath into the duplicate
' and move some lines as they go. Several methods write only part of an element and rely on the
' caller for the surrounding tags.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports ADODB
Imports System.Security.Cryptography
Imports System.Security

Partial Public Class frmITR6
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes into the caller's open writer and leaves it open, so these entries land wherever the
    ''' caller is in its element. The efile type is "EX_" joined to TempNO, so TempNO 3 selects rows
    ''' of type "EX_3"; no matching rows write nothing.
    ''' </summary>
    Private Sub FillExDet(ByVal TempNO As Double, ByVal SW As IO.StreamWriter)
        Dim Rs1 As Recordset
        Rs1 = New Recordset
        Rs1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = '" & "EX_" & TempNO & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If Rs1.RecordCount > 0 Then
            Rs1.MoveFirst()
            Do While Not Rs1.EOF
                SW.WriteLine("<ExemptionOrDednUs54Dtls>")
                ' The section code is upper-cased while the amount is written as stored.
                SW.WriteLine("<ExemptionSecCode>" & UCase(Rs1("txt1").Value.ToString & "") & "</ExemptionSecCode>")
                SW.WriteLine("<ExemptionAmount>" & Rs1("txt2").Value.ToString & "</ExemptionAmount>")
                SW.WriteLine("</ExemptionOrDednUs54Dtls>")
                Rs1.MoveNext()
            Loop
        End If
        Rs1.Close()
        Rs1 = Nothing
    End Sub

    ''' <summary>
    ''' Starts inside an element the caller has opened. It finishes the speculative income block by
    ''' closing SpeculativeInc, then opens SpecifiedInc and fills its IncCYLA, leaving SpecifiedInc
    ''' for the caller to close.
    ''' </summary>
    Private Sub FillCYLA_2014()
        Dim fs As IO.FileStream
        fs = New IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        Dim SW As IO.StreamWriter
        SW = New IO.StreamWriter(fs)
        Dim LStr As String = ""
        Dim Rs As Recordset
        Rs = New Recordset
        Rs.CursorLocation = CursorLocationEnum.adUseClient
        Rs.Open("select * from ret_curloss where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        ' In VB, & binds more loosely than -, so the subtraction runs first: Fig_sp_1 5000 and
        ' Fig_sp_3 1200 give <IncOfCurYrUnderThatHead>3800</IncOfCurYrUnderThatHead>.
        SW.WriteLine("<IncCYLA>") : SW.WriteLine("<IncOfCurYrUnderThatHead>" & Val(Rs("Fig_sp_1").Value) - Val(Rs("Fig_sp_3").Value) & "</IncOfCurYrUnderThatHead>")
        SW.WriteLine("<HPlossCurYrSetoff>" & Val(Rs("Fig_sp_2").Value) & "</HPlossCurYrSetoff>")
        SW.WriteLine("<OthSrcLossNoRaceHorseSetoff>" & Val(Rs("Fig_sp_4").Value) & "</OthSrcLossNoRaceHorseSetoff>")
        SW.WriteLine("<IncOfCurYrAfterSetOff>" & Val(Rs("Fig_sp_5").Value) & "</IncOfCurYrAfterSetOff>")
        SW.WriteLine("</IncCYLA>")
        ' This closing tag and the opening tag on the next line mark where the speculative figures
        ' stop and the Fig_sp35 figures start.
        SW.WriteLine("</SpeculativeInc>")
        SW.WriteLine("<SpecifiedInc>")
        SW.WriteLine("<IncCYLA>") : SW.WriteLine("<IncOfCurYrUnderThatHead>" & Val(Rs("Fig_sp35_1").Value) - Val(Rs("Fig_sp35_3").Value) & "</IncOfCurYrUnderThatHead>")
        SW.WriteLine("<HPlossCurYrSetoff>" & Val(Rs("Fig_sp35_2").Value) & "</HPlossCurYrSetoff>")
        SW.WriteLine("<OthSrcLossNoRaceHorseSetoff>" & Val(Rs("Fig_sp35_4").Value) & "</OthSrcLossNoRaceHorseSetoff>")
        SW.WriteLine("<IncOfCurYrAfterSetOff>" & Val(Rs("Fig_sp35_5").Value) & "</IncOfCurYrAfterSetOff>")
        SW.WriteLine("</IncCYLA>")
        Rs.Close()
        SW.Close()
        fs.Close()
    End Sub

    ''' <summary>
    ''' Emits BankAccountDtls in two passes over ret_Dep1 rows of type NEWBA. Rows with descr YES
    ''' come first, then rows with descr NO. SFlag makes the first row of either pass open the
    ''' wrapper, so the wrapper appears once or not at all. tempI counts the rows from both passes.
    ''' </summary>
    Private Sub GenBank_2015()
        Dim tempAccType As String = ""
        Dim tempI As Integer = 0
        Dim SFlag As Boolean
        Dim fs As IO.FileStream, SW As IO.StreamWriter = Nothing, LStr As String
        SFlag = False : fs = New IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append) : SW = New IO.StreamWriter(fs) : LStr = ""
        Dim Rs As ADODB.Recordset : Rs = New ADODB.Recordset : Rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        'FILL SB
        Rs.Open("select * from ret_Dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'NEWBA' and descr = 'YES'", con, 3, 3)
        If Rs.RecordCount > 0 Then
            Rs.MoveFirst()
            Do While Not Rs.EOF
                ' Year is Val of GlYear's first four characters, so "2016-17" gives 2016. VB's And
                ' binds tighter than Or, so the flag is written for 2017, 2018 and 2020 onward but
                ' not for 2019 when the first row is a YES row.
                If SFlag = False Then LStr = "<BankAccountDtls>" : SW.WriteLine(LStr) : If Val(Mid(GlYear, 1, 4)) >= 2017 And Val(Mid(GlYear, 1, 4)) < 2019 Or Val(Mid(GlYear, 1, 4)) >= 2020 Then SW.WriteLine("<BankDtlsFlag>Y</BankDtlsFlag>")
                ' Before 2019, YES rows go in PriBankDetails. From 2019 on, every account is an
                ' AddtnlBankDetails entry, with UseForRefund telling them apart.
                SFlag = True : If Val(Mid(GlYear, 1, 4)) < 2019 Then LStr = "<PriBankDetails>" Else LStr = "<AddtnlBankDetails>"
                SW.WriteLine(LStr) : LStr = "<IFSCCode>" & Trim(Rs("Fig_1").Value & "") & "</IFSCCode>" : SW.WriteLine(LStr)
                LStr = "<BankName>" & System.Security.SecurityElement.Escape(Rs("Fig_2").Value & "") & "</BankName>" : SW.WriteLine(LStr) : LStr = "<BankAccountNo>" & Rs("Fig_3").Value & "" & "</BankAccountNo>" : SW.WriteLine(LStr)
                If Val(Mid(GlYear, 1, 4)) >= 2019 Then LStr = "<UseForRefund>true</UseForRefund>" : SW.WriteLine(LStr)
                ' CashDeposited is written only for 2017 and only when Fig_5 is positive, so a
                ' zero or blank figure leaves the element out.
                If Val(Mid(GlYear, 1, 4)) = 2017 And Val(Rs("Fig_5").Value & "") > 0 Then LStr = "<CashDeposited>" & Val(Rs("Fig_5").Value & "") & "</CashDeposited>" : SW.WriteLine(LStr)
                If Val(Mid(GlYear, 1, 4)) < 2017 Then
                    ' Before 2017 the type text is mapped to a code: "Savings" to SAV, "Cash
                    ' Credit" to CCT, and anything else, blank included, to CUR.
                    If Rs.Fields("Fig_4").Value & "" = "Savings" Then tempAccType = "SAV" Else If Rs.Fields("Fig_4").Value & "" = "Cash Credit" Then tempAccType = "CCT" Else tempAccType = "CUR"
                    LStr = "<BankAccountType>" & tempAccType & "</BankAccountType>"
                    SW.WriteLine(LStr)
                End If
                If Val(Mid(GlYear, 1, 4)) < 2019 Then LStr = "</PriBankDetails>" Else LStr = "</AddtnlBankDetails>"
                SW.WriteLine(LStr) : tempI = tempI + 1 : Rs.MoveNext()
            Loop
        End If
        ' 3, 3 are ADO's static cursor and optimistic lock values, the same options as the first
        ' query.
        Rs.Close() : Rs.Open("select * from ret_Dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'NEWBA' and descr = 'NO'", con, 3, 3)
        If Rs.RecordCount > 0 Then
            Rs.MoveFirst()
            Do While Not Rs.EOF
                ' This pass writes the wrapper only when there were no YES rows, and its flag
                ' condition is plain 2017 onward, so 2019 does get the flag here.
                If SFlag = False Then LStr = "<BankAccountDtls>" : SW.WriteLine(LStr) : If Val(Mid(GlYear, 1, 4)) >= 2017 Then SW.WriteLine("<BankDtlsFlag>Y</BankDtlsFlag>")
                SFlag = True : LStr = "<AddtnlBankDetails>" : SW.WriteLine(LStr)
                LStr = "<IFSCCode>" & Trim(Rs("Fig_1").Value & "") & "</IFSCCode>" : SW.WriteLine(LStr)
                LStr = "<BankName>" & System.Security.SecurityElement.Escape(Rs("Fig_2").Value & "") & "</BankName>" : SW.WriteLine(LStr)
                LStr = "<BankAccountNo>" & Rs("Fig_3").Value & "" & "</BankAccountNo>" : SW.WriteLine(LStr)
                ' NO rows are marked false so that only the YES accounts are flagged for refund.
                If Val(Mid(GlYear, 1, 4)) >= 2019 Then LStr = "<UseForRefund>false</UseForRefund>" : SW.WriteLine(LStr)
                If Val(Mid(GlYear, 1, 4)) = 2017 And Val(Rs("Fig_5").Value & "") > 0 Then LStr = "<CashDeposited>" & Val(Rs("Fig_5").Value & "") & "</CashDeposited>" : SW.WriteLine(LStr)
                If Val(Mid(GlYear, 1, 4)) < 2017 Then
                    If Rs.Fields("Fig_4").Value & "" = "Savings" Then tempAccType = "SAV" Else If Rs.Fields("Fig_4").Value & "" = "Cash Credit" Then tempAccType = "CCT" Else tempAccType = "CUR"
                    LStr = "<BankAccountType>" & tempAccType & "</BankAccountType>"
                    SW.WriteLine(LStr)
                End If
                LStr = "</AddtnlBankDetails>" : SW.WriteLine(LStr) : tempI = tempI + 1 : Rs.MoveNext()
            Loop
        End If
        Rs.Close()
        ' When neither pass found a row, nothing at all is written, not even an empty wrapper.
        If SFlag = True Then
            ' Before 2017 the count of all accounts from both passes follows them, e.g. two YES
            ' rows and one NO row give <BankAccounts>3</BankAccounts>.
            If Val(Mid(GlYear, 1, 4)) < 2017 Then LStr = "<BankAccounts>" & tempI & "</BankAccounts>" : SW.WriteLine(LStr)
            LStr = "</BankAccountDtls>" : SW.WriteLine(LStr)
        End If
        SW.Close()
    End Sub

    ''' <summary>
    ''' Copies each house-property block that starts at a line containing StartStr from the file at
    ''' ClientPath into the duplicate, stopping at the closing ScheduleHP line. The four lines after
    ''' the start are held back and then written again in a new order around the AddressDetail and
    ''' Rentdetails elements. Lines outside these blocks are not copied.
    ''' </summary>
    Private Sub edfunGeneral_H_2015(ByVal StartStr As String, ByVal EndStr As String)
        Dim TempIFFound As Integer, FTData As Boolean
        Dim fsDup As IO.FileStream
        Dim SW As IO.StreamWriter
        Dim sr As IO.StreamReader
        Dim LStr As String
        Dim ADD1 As String, ADD2 As String, PAN_Co As String, Other_Inc As String, Others_Int As String, LoopStop As String
        ' fs is not declared locally, so this assigns a class-level field; closing sr later closes
        ' that stream too.
        fs = New IO.FileStream(ClientPath, IO.FileMode.Open)
        fsDup = New IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        SW = New IO.StreamWriter(fsDup)
        sr = New IO.StreamReader(fs)
        ADD1 = "" : ADD2 = "" : PAN_Co = "" : Other_Inc = "" : Others_Int = "" : LoopStop = ""
        FTData = False
        Do While sr.Peek > -1
            LStr = sr.ReadLine
            ' Trim on both sides makes the stop line match whatever its indentation.
            If Trim(LStr) = Trim("    </ScheduleHP>") Then Exit Do
            If InStr(LStr, StartStr, CompareMethod.Text) Then
                ADD1 = "" : ADD2 = "" : PAN_Co = "" : Other_Inc = "" : Others_Int = "" : LoopStop = "" : SW.WriteLine(LStr)
                ' The four lines after the start line are buffered, not written: ADD1, ADD2,
                ' PAN_Co and Other_Inc. The buffers are reset for each block so nothing carries
                ' over from the previous property.
                LStr = sr.ReadLine : ADD1 = LStr : LStr = sr.ReadLine : ADD2 = LStr : LStr = sr.ReadLine : PAN_Co = LStr : LStr = sr.ReadLine : Other_Inc = LStr
                LStr = sr.ReadLine : FTData = False
                ' If the fifth line is not the address opener, it is held in Others_Int and
                ' written later just before Rentdetails.
                If Trim(LStr) = "<AddressDetail>" Then FTData = True Else Others_Int = LStr
                If Not Trim(ADD1) = "" Then SW.WriteLine(ADD1)
                GoTo L1
' This loop copies lines up to and including </AddressDetail>. The opener is echoed only when it
' was the fifth line, because a held-back fifth line must not be written here.
L:              If Trim(LStr) = "<AddressDetail>" And FTData = True Then SW.WriteLine(LStr)
                LStr = sr.ReadLine() : SW.WriteLine(LStr)
L1:             If InStr(LStr, "</AddressDetail>", CompareMethod.Text) = 0 Then GoTo L
                If Not Trim(ADD2) = "" Then SW.WriteLine(ADD2)
                If Not Trim(PAN_Co) = "" Then SW.WriteLine(PAN_Co)
                ' When Other_Inc is <ifLetOut>Y</ifLetOut>, it is written just before
                ' TenantDetails and cleared so it is not written a second time before Rentdetails.
                LStr = sr.ReadLine() : If Trim(LStr) = "<TenantDetails>" And Trim(Other_Inc) = "<ifLetOut>Y</ifLetOut>" Then SW.WriteLine(Other_Inc) : Other_Inc = ""
                GoTo L2
' Copies everything between the address and <Rentdetails> except empty co-owner PAN elements.
L3:             If Not Trim(LStr) = "<PAN_CoOwner />" Then SW.WriteLine(LStr)
                LStr = sr.ReadLine : If Trim(LStr) = "<TenantDetails>" And Trim(Other_Inc) = "<ifLetOut>Y</ifLetOut>" Then SW.WriteLine(Other_Inc) : Other_Inc = ""
L2:             If InStr(LStr, "<Rentdetails>", CompareMethod.Text) = 0 Then GoTo L3
                ' The lines still held back land just before the <Rentdetails> line in LStr, which
                ' is written by the loop that follows.
                If Not Trim(Other_Inc) = "" Then SW.WriteLine(Other_Inc)
                If Not Trim(Others_Int) = "" Then SW.WriteLine(Others_Int)
                If Not Trim(LoopStop) = "" Then SW.WriteLine(LoopStop)
                GoTo L4
L5:             SW.WriteLine(LStr) : LStr = sr.ReadLine()
L4:             If InStr(LStr, "</Rentdetails>", CompareMethod.Text) = 0 Then GoTo L5
                SW.WriteLine(LStr) : LStr = sr.ReadLine()
                ' One line past </Rentdetails> is read and written only when it contains EndStr;
                ' otherwise it is dropped and scanning goes on from the next line.
                If InStr(LStr, EndStr, CompareMethod.Text) Then SW.WriteLine(LStr)
                TempIFFound = 1
            End If
        Loop
        sr.Close() : SW.Close()
    End Sub

    ''' <summary>
    ''' Same reordering as edfunGeneral_H_2015, except that the address element matched and copied
    ''' is AddressDetailWithZipCode.
    ''' </summary>
    Private Sub edfunGeneral_H_2017(ByVal StartStr As String, ByVal EndStr As String)
        Dim TempIFFound As Integer, FTData As Boolean
        Dim fsDup As IO.FileStream
        Dim SW As IO.StreamWriter
        Dim sr As IO.StreamReader
        Dim LStr As String
        Dim ADD1 As String, ADD2 As String, PAN_Co As String, Other_Inc As String, Others_Int As String, LoopStop As String
        fs = New IO.FileStream(ClientPath, IO.FileMode.Open)
        fsDup = New IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        SW = New IO.StreamWriter(fsDup)
        sr = New IO.StreamReader(fs)
        ADD1 = "" : ADD2 = "" : PAN_Co = "" : Other_Inc = "" : Others_Int = "" : LoopStop = ""
        FTData = False
        Do While sr.Peek > -1
            LStr = sr.ReadLine
            If Trim(LStr) = Trim("    </ScheduleHP>") Then Exit Do
            If InStr(LStr, StartStr, CompareMethod.Text) Then
                ADD1 = "" : ADD2 = "" : PAN_Co = "" : Other_Inc = "" : Others_Int = "" : LoopStop = "" : SW.WriteLine(LStr)
                LStr = sr.ReadLine : ADD1 = LStr : LStr = sr.ReadLine : ADD2 = LStr : LStr = sr.ReadLine : PAN_Co = LStr : LStr = sr.ReadLine : Other_Inc = LStr
                LStr = sr.ReadLine : FTData = False
                ' The opener is matched exactly after trimming, so an address opener carrying
                ' attributes would be held in Others_Int instead.
                If Trim(LStr) = "<AddressDetailWithZipCode>" Then FTData = True Else Others_Int = LStr
                If Not Trim(ADD1) = "" Then SW.WriteLine(ADD1)
                GoTo L1
L:              If Trim(LStr) = "<AddressDetailWithZipCode>" And FTData = True Then SW.WriteLine(LStr)
                LStr = sr.ReadLine() : SW.WriteLine(LStr)
L1:             If InStr(LStr, "</AddressDetailWithZipCode>", CompareMethod.Text) = 0 Then GoTo L
                If Not Trim(ADD2) = "" Then SW.WriteLine(ADD2)
                If Not Trim(PAN_Co) = "" Then SW.WriteLine(PAN_Co)
                LStr = sr.ReadLine() : If Trim(LStr) = "<TenantDetails>" And Trim(Other_Inc) = "<ifLetOut>Y</ifLetOut>" Then SW.WriteLine(Other_Inc) : Other_Inc = ""
                GoTo L2
L3:             If Not Trim(LStr) = "<PAN_CoOwner />" Then SW.WriteLine(LStr)
                LStr = sr.ReadLine : If Trim(LStr) = "<TenantDetails>" And Trim(Other_Inc) = "<ifLetOut>Y</ifLetOut>" Then SW.WriteLine(Other_Inc) : Other_Inc = ""
L2:             If InStr(LStr, "<Rentdetails>", CompareMethod.Text) = 0 Then GoTo L3
                If Not Trim(Other_Inc) = "" Then SW.WriteLine(Other_Inc)
                If Not Trim(Others_Int) = "" Then SW.WriteLine(Others_Int)
                If Not Trim(LoopStop) = "" Then SW.WriteLine(LoopStop)
                GoTo L4
L5:             SW.WriteLine(LStr) : LStr = sr.ReadLine()
L4:             If InStr(LStr, "</Rentdetails>", CompareMethod.Text) = 0 Then GoTo L5
                SW.WriteLine(LStr) : LStr = sr.ReadLine()
                If InStr(LStr, EndStr, CompareMethod.Text) Then SW.WriteLine(LStr)
                TempIFFound = 1
            End If
        Loop
        sr.Close() : SW.Close()
    End Sub

    ''' <summary>
    ''' Appends TempSTR as a single line. The caller must supply whole tags, because nothing is
    ''' escaped.
    ''' </summary>
    Private Sub ADDSTR(ByVal TempSTR As String)
        Dim fs As IO.FileStream
        Dim SW As IO.StreamWriter
        Dim strline As String
        strline = ""
        fs = New IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        SW = New IO.StreamWriter(fs)
        SW.WriteLine(TempSTR)
        SW.Close()
    End Sub

    ''' <summary>
    ''' Writes the additions and deductions of book profit with every amount set to zero, each block
    ''' closed with its own total tag.
    ''' </summary>
    Private Sub ADDMAT2020()
        Dim fs As IO.FileStream
        Dim SW As IO.StreamWriter
        Dim strline As String
        strline = ""
        fs = New IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        SW = New IO.StreamWriter(fs)
        SW.WriteLine("<AdditionsProfUs115JB>")
        SW.WriteLine("<AmountsCredited>0</AmountsCredited>")
        SW.WriteLine("<AmountsDebited>0</AmountsDebited>")
        SW.WriteLine("<OneFifthTransitionAmt>0</OneFifthTransitionAmt>")
        SW.WriteLine("<OthersInclResidualAdjust>0</OthersInclResidualAdjust>")
        SW.WriteLine("<TotalAdditions>0</TotalAdditions>")
        SW.WriteLine("</AdditionsProfUs115JB>")

        SW.WriteLine("<DeductionsProfUs115JB>")
        SW.WriteLine("<AmountsCredited>0</AmountsCredited>")
        SW.WriteLine("<AmountsDebited>0</AmountsDebited>")
        SW.WriteLine("<OneFifthTransitionAmt>0</OneFifthTransitionAmt>")
        SW.WriteLine("<OthersInclResidualAdjust>0</OthersInclResidualAdjust>")
        SW.WriteLine("<TotalDeductions>0</TotalDeductions>")
        SW.WriteLine("</DeductionsProfUs115JB>")

        SW.Close()
        fs = Nothing
    End Sub

    ''' <summary>
    ''' Appends one OthAuditDtls entry for each audit report under another section of the Act
    ''' (efile rows of type OTHAUDIT: txt1 the section, date1 the date of the report).
    ''' </summary>
    Private Sub ADDOthAudit()
        Dim SW As New IO.StreamWriter(New IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append))
        Dim Rs As New ADODB.Recordset
        Rs.CursorLocation = CursorLocationEnum.adUseClient
        ' Glcode is passed as a query parameter, not spliced into the SQL. Ordering by num1 keeps
        ' the reports in entry order.
        Rs.Open(NewSqlCommand(con, "select * from efile where code = ? and type = 'OTHAUDIT' order by num1", Trim(Glcode)), , CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        Do While Not Rs.EOF
            SW.WriteLine("<OthAuditDtls>")
            SW.WriteLine("<SectionCode>" & Trim(Rs("txt1").Value & "") & "</SectionCode>")
            ' The stored date is passed through JalriviaDate before being written.
            SW.WriteLine("<AuditDate>" & JalriviaDate(Rs("date1").Value & "") & "</AuditDate>")
            SW.WriteLine("</OthAuditDtls>")
            Rs.MoveNext()
        Loop
        Rs.Close()
        SW.Close()
    End Sub

    ''' <summary>
    ''' Appends one OwnershipInfo entry for each owner held in ret_dep1 under d_type OWNER:
    ''' name, address (descr, city, state, pin), PAN in fig_1 and the share in fig_2.
    ''' </summary>
    Private Sub ADDOwner()
        Dim SW As New IO.StreamWriter(New IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append))
        Dim Rs As New ADODB.Recordset
        Rs.CursorLocation = CursorLocationEnum.adUseClient
        ' No rows write nothing, since the loop tests EOF before the first entry.
        Rs.Open(NewSqlCommand(con, "select * from ret_dep1 where code = ? and d_type = 'OWNER'", Trim(Glcode)), , CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        Do While Not Rs.EOF
            SW.WriteLine("<OwnershipInfo>")
            SW.WriteLine("<Name>" & System.Security.SecurityElement.Escape(Rs("name").Value & "") & "</Name>")
            SW.WriteLine("<AddressDetailWithZipCode>")
            SW.WriteLine("<AddrDetail>" & System.Security.SecurityElement.Escape(Rs("descr").Value & "") & "</AddrDetail>")
            SW.WriteLine("<CityOrTownOrDistrict>" & System.Security.SecurityElement.Escape(Rs("city").Value & "") & "</CityOrTownOrDistrict>")
            SW.WriteLine("<StateCode>" & Rs("state").Value & "" & "</StateCode>")
            ' The country code is always 91. Only the name, address and city are escaped; state
            ' and pin are written as stored.
            SW.WriteLine("<CountryCode>91</CountryCode>")
            SW.WriteLine("<PinCode>" & Rs("pin").Value & "" & "</PinCode>")
            SW.WriteLine("</AddressDetailWithZipCode>")
            SW.WriteLine("<PAN>" & Trim(Rs("fig_1").Value & "") & "</PAN>")
            SW.WriteLine("<Percentage>" & Val(Rs("fig_2").Value & "") & "</Percentage>")
            SW.WriteLine("</OwnershipInfo>")
            Rs.MoveNext()
        Loop
        Rs.Close()
        SW.Close()
    End Sub

    ''' <summary>
    ''' Appends the raw materials of a manufacturing concern, the ManfactrConcern rows of ds, each with
    ''' the yield of finished products, its percentage and the shortage held for that item in an
    ''' efile row of type MANU (txt1 the item, num1 to num3; 0 without one), and closes
    ''' ManfactrConcern, whose span the caller ends at its opening tag.
    ''' </summary>
    Private Sub ADDManu()
        Dim SW As New IO.StreamWriter(New IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append))
        Dim Rs As New ADODB.Recordset
        ' Tags(i) is filled from column num(i+1), so index 0 takes num1 as YieldFinishedProducts
        ' and index 2 takes num3 as Shortage.
        Dim Tags() As String = {"YieldFinishedProducts", "PercentYield", "Shortage"}
        Rs.CursorLocation = CursorLocationEnum.adUseClient
        For Each Row As DataRow In ds.Tables("ManfactrConcern").Rows
            SW.WriteLine("<RawMaterial>")
            For Each Col As DataColumn In ds.Tables("ManfactrConcern").Columns
                ' Only columns mapped as elements become child tags, named after the column, in
                ' column order. Values are written without escaping.
                If Col.ColumnMapping = MappingType.Element Then SW.WriteLine("<" & Col.ColumnName & ">" & Row(Col) & "" & "</" & Col.ColumnName & ">")
            Next
            ' The one recordset is reopened for each raw material and matched on ItemName. It must
            ' be closed before the next row opens it again.
            Rs.Open(NewSqlCommand(con, "select * from efile where code = ? and type = 'MANU' and txt1 = ?", Trim(Glcode), Row("ItemName") & ""), , CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            ' When several efile rows match, only the first row's figures are used. No match
            ' writes all three tags as 0.
            For i As Integer = 0 To 2
                If Rs.RecordCount > 0 Then
                    SW.WriteLine("<" & Tags(i) & ">" & Val(Rs("num" & (i + 1)).Value & "") & "</" & Tags(i) & ">")
                Else
                    SW.WriteLine("<" & Tags(i) & ">0</" & Tags(i) & ">")
                End If
            Next
            Rs.Close()
            SW.WriteLine("</RawMaterial>")
        Next
        ' Closes ManfactrConcern after the last raw material, even when ds has no rows.
        SW.WriteLine("</ManfactrConcern>")
        SW.Close()
    End Sub

End Class
