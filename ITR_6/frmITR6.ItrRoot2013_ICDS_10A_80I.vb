' Builds and rewrites the ITR-6 return XML at ClientPath line by line, using the sibling file
' ClientPath & "_Dup" as a work copy. The edfunGeneral_ITR_* routines and RemoveRows_Xml read the
' whole file, transform each line into _Dup, then copy _Dup back over ClientPath and delete it.
' EditXmlFile, edfunGeneral_OTNew and edfunGeneral_2_SI (unless flg is set) copy only selected
' lines into _Dup and leave it in place. The remaining routines append schedule elements to _Dup
' from ADODB recordsets over efile, ret_taxes and ret_dep1, selected by Glcode. Each appending
' routine opens _Dup in Append mode and closes it before returning, so the order in which callers
' run them is the order of the elements in the file.
Imports System.IO
Imports ADODB
Partial Public Class frmITR6
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rewrites the file so its elements carry the ITRForm: prefix under an ITRETURN:ITR root,
    ''' writing the DeductUndChapVIA block twice, first under the Usr name and then under the
    ''' original name.
    ''' </summary>
    Private Sub edfunGeneral_ITR_2013()
        Dim dir2 As FileInfo
        Dim file As FileInfo
        ' fs is a class field, not a local. Closing the reader at the end also closes this stream.
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim sw1 As FileStream
        Dim sw As StreamWriter
        Dim sr As StreamReader
        Dim str, str1 As String
        ' Append mode creates _Dup when it is missing. Otherwise it writes after the content
        ' already there, and that content is then copied over ClientPath with the rest.
        sw1 = New FileStream(ClientPath & "_Dup", FileMode.Append)
        sw = New StreamWriter(sw1)
        sr = New StreamReader(fs)

        ' The first source line is read and dropped. The declaration written next takes its place,
        ' as the root written below takes the place of the second line read after it.
        str = sr.ReadLine
        str = "<?xml version=""1.0"" encoding=""UTF-8""?>"
        sw.WriteLine(str)

        str = "<ITRETURN:ITR xsi:schemaLocation=""http://incometaxindiaefiling.gov.in/main CorpITRMain13.xsd"" xmlns:ITRForm =""http://incometaxindiaefiling.gov.in/Corpmaster"" xmlns:ITR5FORM = ""http://incometaxindiaefiling.gov.in/ITR5"" xmlns:ITR6FORM = ""http://incometaxindiaefiling.gov.in/ITR6"" xmlns:ITR8FORM = ""http://incometaxindiaefiling.gov.in/ITR8"" xmlns:ITRETURN = ""http://incometaxindiaefiling.gov.in/main"" xmlns:xsi = ""http://www.w3.org/2001/XMLSchema-instance"">"
        sw.WriteLine(str)
        str = sr.ReadLine
        ' Peek is checked before each read, so the loop ends right after the last line has been
        ' read and written.
        Do While sr.Peek() > -1

            str = sr.ReadLine
            ' Every "<" gets the prefix, closing tags included. "</Name>" becomes
            ' "<ITRForm:/Name>", which is why the end test below compares against
            ' "<ITRForm:/UsrDeductUndChapVIA>".
            str = Replace(str, "<", "<ITRForm:")
            ' Example: "<DeductUndChapVIA>" becomes "<ITRForm:DeductUndChapVIA>" and then
            ' "<ITRForm:UsrDeductUndChapVIA>".
            str = Replace(str, "DeductUndChapVIA", "UsrDeductUndChapVIA")
            If Trim(str) = "<ITRForm:UsrDeductUndChapVIA>" Then
                ' Inside the block, each line is written at once and also kept in ComboBox1, which
                ' serves as the buffer for the second copy.
                Do While sr.Peek() > -1
                    If Trim(str) = "<ITRForm:/UsrDeductUndChapVIA>" Then
                        sw.WriteLine(str)
                        ComboBox1.Items.Add(str)
                        ' Replays every ComboBox1 item with the name turned back to
                        ' DeductUndChapVIA. Items are not cleared here, so any items the list
                        ' already held are written as well.
                        For i As Integer = 0 To ComboBox1.Items.Count - 1
                            str1 = ComboBox1.Items(i)
                            str1 = Replace(str1, "UsrDeductUndChapVIA", "DeductUndChapVIA")
                            sw.WriteLine(str1)
                        Next
                        ' Skips the write after the If, because the closing line has already been
                        ' written.
                        GoTo Nextl
                    Else
                        sw.WriteLine(str)
                        ComboBox1.Items.Add(str)
                    End If
                    str = sr.ReadLine
                    str = Replace(str, "<", "<ITRForm:")
                    str = Replace(str, "DeductUndChapVIA", "UsrDeductUndChapVIA")
                Loop
            End If
            ' If the file ends before the block closes, the inner loop stops and the last line
            ' read is written here.
            sw.WriteLine(str)
Nextl:
        Loop

        sr.Close()
        sw.Close()
        ' The copy replaces ClientPath and the temporary file is removed.
        dir2 = New FileInfo(ClientPath & "_Dup")
        ' Overwrites ClientPath with the rewritten copy.
        file = dir2.CopyTo(ClientPath, True)
        dir2.Delete()
    End Sub
    ''' <summary>
    ''' Same rewrite as edfunGeneral_ITR_2013, differing only in the XML declaration and the root
    ''' element that are written.
    ''' </summary>
    Private Sub edfunGeneral_ITR_2014()
        Dim dir2 As FileInfo
        Dim file As FileInfo
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim sw1 As FileStream
        Dim sw As StreamWriter
        Dim sr As StreamReader
        Dim str, str1 As String
        sw1 = New FileStream(ClientPath & "_Dup", FileMode.Append)
        sw = New StreamWriter(sw1)
        sr = New StreamReader(fs)

        str = sr.ReadLine
        str = "<?xml version=""1.0"" encoding=""ISO-8859-1""?>"
        str = "<?xml version=""1.0"" encoding=""UTF-8"" standalone=""no"" ?>"
        ' The declaration written is the standalone="no" one assigned last.
        sw.WriteLine(str)
        str = "<ITRETURN:ITR xsi:schemaLocation=""http://incometaxindiaefiling.gov.in/main CorpITRMain13.xsd"" xmlns:ITRForm =""http://incometaxindiaefiling.gov.in/Corpmaster"" xmlns:ITR5FORM = ""http://incometaxindiaefiling.gov.in/ITR5"" xmlns:ITR6FORM = ""http://incometaxindiaefiling.gov.in/ITR6"" xmlns:ITR8FORM = ""http://incometaxindiaefiling.gov.in/ITR8"" xmlns:ITRETURN = ""http://incometaxindiaefiling.gov.in/main"" xmlns:xsi = ""http://www.w3.org/2001/XMLSchema-instance"">"
        str = "<ITRETURN:ITR xmlns:ITRETURN=""http://incometaxindiaefiling.gov.in/main"" xmlns:ITR6FORM=""http://incometaxindiaefiling.gov.in/ITR6"" xmlns:ITRForm=""http://incometaxindiaefiling.gov.in/Corpmaster"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"">"
        ' The root written is the shorter one, declaring only the ITRETURN, ITR6FORM, ITRForm and
        ' xsi namespaces.
        sw.WriteLine(str)
        str = sr.ReadLine
        Do While sr.Peek() > -1
            str = sr.ReadLine
            str = Replace(str, "<", "<ITRForm:")
            str = Replace(str, "DeductUndChapVIA", "UsrDeductUndChapVIA")
            If Trim(str) = "<ITRForm:UsrDeductUndChapVIA>" Then
                Do While sr.Peek() > -1
                    If Trim(str) = "<ITRForm:/UsrDeductUndChapVIA>" Then
                        sw.WriteLine(str)
                        ComboBox1.Items.Add(str)
                        For i As Integer = 0 To ComboBox1.Items.Count - 1
                            str1 = ComboBox1.Items(i)
                            str1 = Replace(str1, "UsrDeductUndChapVIA", "DeductUndChapVIA")
                            sw.WriteLine(str1)
                        Next
                        GoTo Nextl
                    Else
                        sw.WriteLine(str)
                        ComboBox1.Items.Add(str)
                    End If
                    str = sr.ReadLine
                    str = Replace(str, "<", "<ITRForm:")
                    str = Replace(str, "DeductUndChapVIA", "UsrDeductUndChapVIA")
                Loop
            End If
            sw.WriteLine(str)
Nextl:
        Loop

        sr.Close()
        sw.Close()
        dir2 = New FileInfo(ClientPath & "_Dup")
        file = dir2.CopyTo(ClientPath, True)
        dir2.Delete()
    End Sub
    ''' <summary>
    ''' Same rewrite as edfunGeneral_ITR_2014, but it also handles source tags that already carry
    ''' the ITRForm: prefix.
    ''' </summary>
    Private Sub edfunGeneral_ITR_2014_Update()
        Dim dir2 As FileInfo
        Dim file As FileInfo
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim sw1 As FileStream
        Dim sw As StreamWriter
        Dim sr As StreamReader
        Dim str, str1 As String
        sw1 = New FileStream(ClientPath & "_Dup", FileMode.Append)
        sw = New StreamWriter(sw1)
        sr = New StreamReader(fs)

        str = sr.ReadLine
        str = "<?xml version=""1.0"" encoding=""ISO-8859-1""?>"
        str = "<?xml version=""1.0"" encoding=""UTF-8"" standalone=""no"" ?>"
        sw.WriteLine(str)
        str = "<ITRETURN:ITR xmlns:ITRETURN=""http://incometaxindiaefiling.gov.in/main"" xmlns:ITR6FORM=""http://incometaxindiaefiling.gov.in/ITR6"" xmlns:ITRForm=""http://incometaxindiaefiling.gov.in/Corpmaster"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"">"
        sw.WriteLine(str)
        str = sr.ReadLine
        Do While sr.Peek() > -1
            str = sr.ReadLine
            str = Replace(str, "<", "<ITRForm:")
            ' Example: "<ITRForm:Name>" first becomes "<ITRForm:ITRForm:Name>" and is collapsed
            ' back to "<ITRForm:Name>".
            str = Replace(str, "<ITRForm:ITRForm:", "<ITRForm:")
            ' Example: "</ITRForm:Name>" first becomes "<ITRForm:/ITRForm:Name>" and is turned
            ' back into "</ITRForm:Name>". An unprefixed "</Name>" still ends as
            ' "<ITRForm:/Name>".
            str = Replace(str, "<ITRForm:/ITRForm:", "</ITRForm:")
            str = Replace(str, "DeductUndChapVIA", "UsrDeductUndChapVIA")
            If Trim(str) = "<ITRForm:UsrDeductUndChapVIA>" Then
                Do While sr.Peek() > -1
                    If Trim(str) = "<ITRForm:/UsrDeductUndChapVIA>" Then
                        sw.WriteLine(str)
                        ComboBox1.Items.Add(str)
                        For i As Integer = 0 To ComboBox1.Items.Count - 1
                            str1 = ComboBox1.Items(i)
                            str1 = Replace(str1, "UsrDeductUndChapVIA", "DeductUndChapVIA")
                            sw.WriteLine(str1)
                        Next
                        GoTo Nextl
                    Else
                        sw.WriteLine(str)
                        ComboBox1.Items.Add(str)
                    End If
                    str = sr.ReadLine
                    ' The inner loop repeats the same three-step substitution so that lines inside
                    ' the block match lines outside it.
                    str = Replace(str, "<", "<ITRForm:")
                    str = Replace(str, "<ITRForm:ITRForm:", "<ITRForm:")
                    str = Replace(str, "<ITRForm:/ITRForm:", "</ITRForm:")
                    str = Replace(str, "DeductUndChapVIA", "UsrDeductUndChapVIA")
                Loop
            End If
            sw.WriteLine(str)
Nextl:
        Loop

        sr.Close()
        sw.Close()
        dir2 = New FileInfo(ClientPath & "_Dup")
        file = dir2.CopyTo(ClientPath, True)
        dir2.Delete()
    End Sub
    ''' <summary>
    ''' Rewrites a DataSet-style XML export in place: renames NewDataSet, strips two default
    ''' namespace declarations and cuts the time part off dates.
    ''' </summary>
    Private Sub RemoveRows_Xml()
        ' Declares its own local fs, so the class field is not touched here.
        Dim fs As New FileStream(ClientPath, FileMode.Open)
        Dim f1 As New FileInfo(ClientPath & "_Dup")
        ' The stale copy is removed first, because FileMode.CreateNew throws if the file already
        ' exists.
        If f1.Exists Then
            f1.Delete()
        End If
        Dim fs1 As FileStream
        fs1 = New FileStream(ClientPath & "_Dup", FileMode.CreateNew)
        Dim sw As New StreamWriter(fs1)
        Dim sr As New StreamReader(fs)
        Dim str As String
        Dim l, k As Integer
        Dim search As String = "xmlns=""http://incometaxindiaefiling.gov.in/ITR6"""
        Dim search1 As String = "xmlns=""http://incometaxindiaefiling.gov.in/Corpmaster"""
        Do While sr.Peek <> -1
            str = sr.ReadLine
            ' InStr with CompareMethod.Text ignores case, while Replace uses its default
            ' case-sensitive comparison.
            If InStr(str, "NewDataSet", CompareMethod.Text) <> 0 Then str = Replace(str, "NewDataSet", "ITR")
            If str = "<NewDataSet>" Or str = "</NewDataSet>" Then GoTo Nextl
            ' Removing these xmlns attributes leaves the elements without a default namespace.
            If InStr(str, search, CompareMethod.Text) <> 0 Then str = Replace(str, search, "")
            If InStr(str, search1, CompareMethod.Text) <> 0 Then str = Replace(str, search1, "")

            If InStr(str, "NewDataSet", CompareMethod.Text) <> 0 Then str = Replace(str, "NewDataSet ", "ITRETURN:ITR")

            ' Example: "<DOB>2013-04-01T00:00:00+05:30</DOB>": l points at the T, k at the "<" of
            ' the closing tag, and the line becomes "<DOB>2013-04-01</DOB>".
            If InStr(str, "T00:00:00", CompareMethod.Text) <> 0 Then
                l = InStr(str, "T00:", CompareMethod.Text)
                k = InStr(l, str, "<", CompareMethod.Text)
                str = Mid(str, 1, l - 1) & Mid(str, k)
                sw.WriteLine(str)
            Else
                sw.WriteLine(str)
            End If


Nextl:
        Loop
        sr.Close()
        sw.Close()

        Dim file As FileInfo
        ' Overwrites ClientPath with the cleaned copy and then removes _Dup.
        file = f1.CopyTo(ClientPath, True)
        f1.Delete()
    End Sub
    ''' <summary>
    ''' Starts a fresh _Dup holding the file up to and including the first line that contains
    ''' &lt;OrgFirmInfo&gt;, ignoring case. ClientPath is left unchanged, and _Dup stays for later
    ''' appends.
    ''' </summary>
    Private Sub EditXmlFile()
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim f1 As New FileInfo(ClientPath & "_Dup")
        If f1.Exists Then
            f1.Delete()
        End If
        Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.CreateNew)
        Dim sw As New StreamWriter(fs1)
        Dim sr As New StreamReader(fs)
        Dim str As String
        Do While sr.Peek <> -1
            str = sr.ReadLine
            ' InStr returns a position, and any non-zero position counts as True.
            If InStr(str, "<OrgFirmInfo>", CompareMethod.Text) Then
                sw.WriteLine(str)
                Exit Do
            End If
            sw.WriteLine(str)
        Loop
        sr.Close()
        sw.Close()
    End Sub
    ''' <summary>
    ''' Appends to _Dup the lines from the first line containing StartStr onward, continuing past
    ''' each EndStr line only while the next line starts another StartStr entry.
    ''' </summary>
    Private Sub edfunGeneral_2_SI(ByVal StartStr As String, ByVal EndStr As String, Optional ByVal flg As Boolean = False)
        Dim sw1 As FileStream
        Dim sw As StreamWriter
        Dim sr As StreamReader
        Dim flgstart As Integer
        Dim rs As New ADODB.Recordset
        fs = New FileStream(ClientPath, FileMode.Open)
        sw1 = New FileStream(ClientPath & "_Dup", FileMode.Append)
        sw = New StreamWriter(sw1)
        sr = New StreamReader(fs)
        Dim str As String
        Do While sr.Peek > -1
            str = sr.ReadLine
            ' flgstart stays 0 until the first StartStr line, so everything before it is skipped.
            If flgstart = 1 Then
            Else
                If InStr(str, StartStr, CompareMethod.Text) = 0 Then GoTo Nextl
            End If
            sw.WriteLine(str)
            ' Example: after a line with EndStr, a next line holding StartStr is written and
            ' copying goes on. Any other next line, or end of file, stops the copy without writing
            ' that line.
            If InStr(str, EndStr, CompareMethod.Text) Then
                str = sr.ReadLine
                If InStr(str, StartStr, CompareMethod.Text) Then sw.WriteLine(str) Else Exit Do
            End If
            flgstart = 1
Nextl:
        Loop

        sr.Close()
        sw.Close()
        ' Only with flg set does _Dup replace ClientPath. Otherwise _Dup is kept for further
        ' appends.
        If flg Then
            Dim Dir1 As FileInfo
            Dim file1 As FileInfo
            Dir1 = New FileInfo(ClientPath & "_Dup")
            file1 = Dir1.CopyTo(ClientPath, True)
            Dir1.Delete()
        End If
    End Sub
    ''' <summary>
    ''' Appends to _Dup the lines from the first one containing StartStr up to, but not including, a
    ''' stop line.
    ''' </summary>
    Private Sub edfunGeneral_OTNew(ByVal StartStr As String, ByVal EndStr As String)
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim sw1 As FileStream
        Dim sw As StreamWriter
        Dim sr As StreamReader
        Dim str As String
        sw1 = New FileStream(ClientPath & "_Dup", FileMode.Append)
        sw = New StreamWriter(sw1)
        sr = New StreamReader(fs)
        Dim flgstart As Boolean = False
        Do While sr.Peek > -1
            str = sr.ReadLine
            ' The stop tests run before the StartStr test, so a stop line met before StartStr ends
            ' the copy with nothing written.
            If Trim(str) = "<Deductions>" Then GoTo last1
            ' Example: GlYear "2014-15" gives Val("2014") = 2014, so copying also stops at
            ' <IncChargblSplRateOS>. For "2013-14" it does not.
            If Trim(str) = "<IncChargblSplRateOS>" And Val(Mid(GlYear, 1, 4)) >= 2014 Then GoTo last1
            If flgstart Then
            Else
                If InStr(str, StartStr, CompareMethod.Text) = 0 Then GoTo Nextl
            End If
            sw.WriteLine(str)
            flgstart = True
Nextl:
        Loop
last1:
        sr.Close()
        sw.Close()
    End Sub
    ''' <summary>
    ''' Appends, after AnyOtherIncome in ScheduleOS, one OthersGrossDtls entry for each other
    ''' income held as an efile row of type OTH_OTH (txt1 its nature, num1 its amount).
    ''' </summary>
    Private Sub OTH_OTH()
        Dim sw As New StreamWriter(New FileStream(ClientPath & "_Dup", FileMode.Append))
        Dim rs As New ADODB.Recordset
        rs.CursorLocation = CursorLocationEnum.adUseClient
        rs.Open(NewSqlCommand(con, "select * from efile where code = ? and type = 'OTH_OTH'", Trim(Glcode)), , CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        Do While Not rs.EOF
            sw.WriteLine("<OthersGrossDtls>")
            ' Appending "" turns a database Null into an empty string. Escape replaces <, >, &, "
            ' and ' with entities so the nature cannot break the XML.
            sw.WriteLine("<SourceDescription>" & System.Security.SecurityElement.Escape(rs.Fields("txt1").Value & "") & "</SourceDescription>")
            ' Val reads only the leading number, so an empty value gives 0 and "1,200" gives 1.
            sw.WriteLine("<SourceAmount>" & Val(rs.Fields("num1").Value & "") & "</SourceAmount>")
            sw.WriteLine("</OthersGrossDtls>")
            rs.MoveNext()
        Loop
        rs.Close()
        sw.Close()
    End Sub
    ''' <summary>
    ''' Appends, after IncChargeableFrmOthSrc, the receipt of dividend (txt1 DIVIDEND) or lottery
    ''' income by period, from efile rows of type OTH_LAST: num1 to num5 are the amounts up to
    ''' 15 June, 15 September, 15 December, 15 March and 31 March.
    ''' </summary>
    Private Sub OTH_NewLast()
        Dim sw As New StreamWriter(New FileStream(ClientPath & "_Dup", FileMode.Append))
        Dim rs As New ADODB.Recordset
        ' Tags(i) receives num(i+1), so the array order fixes which period each amount lands in.
        Dim Tags() As String = {"Upto15Of6", "Upto15Of9", "Up16Of9To15Of12", "Up16Of12To15Of3", "Up16Of3To31Of3"}
        Dim Head As String
        rs.CursorLocation = CursorLocationEnum.adUseClient
        rs.Open(NewSqlCommand(con, "select * from efile where code = ? and type = 'OTH_LAST'", Trim(Glcode)), , CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        Do While Not rs.EOF
            ' The match ignores case and surrounding spaces. Any other txt1, an empty one
            ' included, is written as lottery income.
            If UCase(Trim(rs.Fields("txt1").Value & "")) = "DIVIDEND" Then Head = "DividendIncUs115BBDA" Else Head = "IncFrmLottery"
            sw.WriteLine("<" & Head & ">")
            sw.WriteLine("<DateRange>")
            For i As Integer = 0 To 4
                ' Example: num3 = 500 is written as <Up16Of9To15Of12>500</Up16Of9To15Of12>.
                sw.WriteLine("<" & Tags(i) & ">" & Val(rs.Fields("num" & (i + 1)).Value & "") & "</" & Tags(i) & ">")
            Next
            sw.WriteLine("</DateRange>")
            sw.WriteLine("</" & Head & ">")
            rs.MoveNext()
        Loop
        rs.Close()
        sw.Close()
    End Sub
    ''' <summary>
    ''' Appends ScheduleICDS from the ret_taxes row of type ICDS for Glcode, or nothing when no such
    ''' row exists.
    ''' </summary>
    Private Sub ICDS()
        Dim sw1 As FileStream
        Dim sw As StreamWriter
        sw1 = New FileStream(ClientPath & "_Dup", FileMode.Append)
        sw = New StreamWriter(sw1)
        Dim str As String = ""
        Dim rs As New ADODB.Recordset
        ' A client-side cursor gives a real RecordCount, which the test below depends on.
        rs.CursorLocation = CursorLocationEnum.adUseClient
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = con
        cmd.CommandText = "select * from ret_taxes where code = ? and d_type = 'ICDS'"
        cmd.Parameters.Append(cmd.CreateParameter("code", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 255, Trim(Glcode)))
        rs.Open(cmd, , CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            ' Only the first matching row is used, even when several exist.
            rs.MoveFirst()
            sw.WriteLine("<ScheduleICDS>")
            sw.WriteLine("<AccPolicyAmt>" & Val(rs.Fields("name_bank").Value & "") & "</AccPolicyAmt>")
            sw.WriteLine("<InventoriesValue>" & Val(rs.Fields("add_bank1").Value & "") & "</InventoriesValue>")
            sw.WriteLine("<ConstContractsAmt>" & Val(rs.Fields("add_bank2").Value & "") & "</ConstContractsAmt>")
            sw.WriteLine("<RevenueRcgAmt>" & Val(rs.Fields("bank_amt").Value & "") & "</RevenueRcgAmt>")
            sw.WriteLine("<TangibleFixedAsset>" & Val(rs.Fields("circle").Value & "") & "</TangibleFixedAsset>")
            sw.WriteLine("<ForeignExgRates>" & Val(rs.Fields("tan").Value & "") & "</ForeignExgRates>")
            sw.WriteLine("<GovtGrants>" & Val(rs.Fields("amt_recd").Value & "") & "</GovtGrants>")
            sw.WriteLine("<Securities>" & Val(rs.Fields("rate_intt").Value & "") & "</Securities>")
            sw.WriteLine("<BorrowingCosts>" & Val(rs.Fields("last_amt").Value & "") & "</BorrowingCosts>")
            sw.WriteLine("<ProvAssets>" & Val(rs.Fields("nat_payment").Value & "") & "</ProvAssets>")
            ' For years before 2018 the net total is written as stored, sign included.
            If Val(Mid(GlYear, 1, 4)) < 2018 Then
                sw.WriteLine("<TotalNetAmt>" & Val(rs.Fields("fig_tot1").Value & "") & "</TotalNetAmt>")
            Else
                If Val(rs.Fields("fig_tot1").Value & "") >= 0 Then
                    sw.WriteLine("<TotalNetAmt>" & Val(rs.Fields("fig_tot1").Value & "") & "</TotalNetAmt>")
                Else
                    ' Example: fig_tot1 = -2500 is written as
                    ' <TotalNetAmtNegative>2500</TotalNetAmtNegative>.
                    sw.WriteLine("<TotalNetAmtNegative>" & Val(rs.Fields("fig_tot1").Value & "") * -1 & "</TotalNetAmtNegative>")
                End If
            End If
            sw.WriteLine("</ScheduleICDS>")
        End If
        rs.Close()
        sw.Close()
    End Sub
    ''' <summary>
    ''' Appends one StartStr … EndStr entry for each row the given ret_dep1 query returns (Schedule
    ''' 10A/10AA and the like): the undertaking in descr and the deduction in fig_1.
    ''' </summary>
    Private Sub edfunGeneral_10GEN2(ByVal DType As String, ByVal Sql As String, ByVal StartStr As String, ByVal EndStr As String)
        Dim sw As New StreamWriter(New FileStream(ClientPath & "_Dup", FileMode.Append))
        Dim rs As New ADODB.Recordset
        rs.CursorLocation = CursorLocationEnum.adUseClient
        ' Sql is executed as given, as one text command on con.
        rs.Open(Sql, con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        Do While Not rs.EOF
            sw.WriteLine("          " & StartStr)
            sw.WriteLine("            <Undertaking>" & System.Security.SecurityElement.Escape(rs.Fields("descr").Value & "") & "</Undertaking>")
            ' The element name is built from DType. For example, "10A" gives <AmtDeductUs10A>.
            sw.WriteLine("            <AmtDeductUs" & DType & ">" & Val(rs.Fields("fig_1").Value & "") & "</AmtDeductUs" & DType & ">")
            sw.WriteLine("          " & EndStr)
            rs.MoveNext()
        Loop
        rs.Close()
        sw.Close()
    End Sub

    ''' <summary>
    ''' Appends a whole schedule (SchOpen … SchClose) with an entry for each row of the query and
    ''' the total of fig_1; nothing when the query returns no row.
    ''' </summary>
    Private Sub edfunGeneral_10GEN(ByVal DType As String, ByVal Sql As String, ByVal SchOpen As String, ByVal StartStr As String, ByVal EndStr As String, ByVal SchClose As String)
        Dim rs As New ADODB.Recordset
        Dim Tot As Double = 0
        Dim Cnt As Integer
        rs.CursorLocation = CursorLocationEnum.adUseClient
        rs.Open(Sql, con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        ' The count and total come from a first pass over the query. edfunGeneral_10GEN2 then runs
        ' the same query again to write the entries.
        Cnt = rs.RecordCount
        Do While Not rs.EOF
            ' Example: fig_1 values "1500" and "2500.50" give Tot = 4000.5, written as
            ' <TotalDedUs10A>4000.5</TotalDedUs10A>.
            Tot = Tot + Val(rs.Fields("fig_1").Value & "")
            rs.MoveNext()
        Loop
        rs.Close()
        ' With no rows, even the schedule's opening and closing tags are left out.
        If Cnt > 0 Then
            Call edfunGeneral_WL("    " & SchOpen)
            Call edfunGeneral_10GEN2(DType, Sql, StartStr, EndStr)
            Call edfunGeneral_WL("          <TotalDedUs" & DType & ">" & Tot & "</TotalDedUs" & DType & ">")
            Call edfunGeneral_WL("    " & SchClose)
        End If
    End Sub

    Private Sub Schedule80IA_2014()
        Call edfunGeneral_WL("    <Schedule80_IA >")
        ' Schedule80I_2014 runs first, because it is an argument, so its entries are written and
        ' its writer closed before the total line is passed on. An empty Grp takes every group.
        Call edfunGeneral_WL("          <TotSchedule80_IA>" & Schedule80I_2014("80IA", "", "<DeductUs80IA>", "</DeductUs80IA>") & "</TotSchedule80_IA>")
        Call edfunGeneral_WL("    </Schedule80_IA>")
    End Sub

    Private Sub Schedule80IB_2014()
        Call edfunGeneral_WL("    <Schedule80_IB >")
        Call edfunGeneral_WL("          <TotSchedule80_IB>" & Schedule80I_2014("80IB", "", "<DeductUs80IB>", "</DeductUs80IB>") & "</TotSchedule80_IB>")
        Call edfunGeneral_WL("    </Schedule80_IB>")
    End Sub

    ''' <summary>
    ''' Opens Schedule80_IC with the undertakings in Sikkim, Himachal Pradesh and Uttaranchal; the
    ''' caller copies the north-east part, the total and the closing tag.
    ''' </summary>
    Private Sub Schedule80IC_2014()
        Call edfunGeneral_WL("    <Schedule80_IC >")
        ' The returned totals are discarded here. The three calls run in order, which fixes the
        ' order of the state groups. Grp must equal the stored grp text exactly.
        Schedule80I_2014("80IC", "Sikkim", "<DeductInSikkim>", "</DeductInSikkim>")
        Schedule80I_2014("80IC", "Himachal Pradesh", "<DeductInHP>", "</DeductInHP>")
        Schedule80I_2014("80IC", "Uttaranchal", "<DeductInUttaranchal>", "</DeductInUttaranchal>")
    End Sub

    ''' <summary>
    ''' Writes one entry for each ret_dep1 row of the section DType (and of the group Grp, when
    ''' given): undertaking in descr, deduction in fig_1. Returns the total deduction.
    ''' </summary>
    Private Function Schedule80I_2014(ByVal DType As String, ByVal Grp As String, ByVal StartStr As String, ByVal EndStr As String) As Double
        Dim sw As New StreamWriter(New FileStream(ClientPath & "_Dup", FileMode.Append))
        Dim rs As New ADODB.Recordset
        Dim Tot As Double = 0
        rs.CursorLocation = CursorLocationEnum.adUseClient
        ' With Grp empty, "? = ''" is true and every group of DType is returned. Otherwise only
        ' rows whose grp equals Grp are returned. Rows come sorted by grp.
        rs.Open(NewSqlCommand(con, "select * from ret_dep1 where code = ? and d_type = ? and (? = '' or grp = ?) order by grp", Trim(Glcode), DType, Grp, Grp), , CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        Do While Not rs.EOF
            sw.WriteLine("          " & StartStr)
            sw.WriteLine("            <Undertaking>" & System.Security.SecurityElement.Escape(rs.Fields("descr").Value & "") & "</Undertaking>")
            sw.WriteLine("            <AmtDeductUs" & DType & ">" & Val(rs.Fields("fig_1").Value & "") & "</AmtDeductUs" & DType & ">")
            sw.WriteLine("          " & EndStr)
            ' Each row's fig_1 goes through Val, so a Null or non-numeric value adds 0. Rows of
            ' 300 and 700 return 1000.
            Tot = Tot + Val(rs.Fields("fig_1").Value & "")
            rs.MoveNext()
        Loop
        rs.Close()
        sw.Close()
        Return Tot
    End Function
End Class
