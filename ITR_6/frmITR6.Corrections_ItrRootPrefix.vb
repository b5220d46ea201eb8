' Rewrites the return XML file at ClientPath in place, one pass per routine. Each routine reads
' ClientPath line by line through the form-level stream fs and writes the kept, changed or
' inserted lines to ClientPath & "_Dup". It then copies that file back over ClientPath and deletes
' it. The edfunGeneral_ITR* routines replace the root element and prefix every tag with
' "ITRForm:". edfunGeneral_ITR1 then turns the resulting "<ITRForm:/X>" closing tags back into
' valid "</ITRForm:X>" form. The other routines patch particular tags, using the year taken from
' GlYear or values read from the database for Glcode.
Imports ADODB
Imports System.IO

Partial Public Class frmITR6
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Patches a return through a chain of ElseIf checks that are tested on each line in order, so
    ''' only the first matching tag test applies to a line. State carried between lines is kept in
    ''' local flags: whether an Ind AS P&amp;L section was seen, whether a bad-debt total was
    ''' already emitted, and whether the reader is inside ScheduleDOA.
    ''' </summary>
    Private Sub Correction2020()

        Dim IsDispDetailExist As Boolean

        ' INDAS is form-level state and is cleared on every run, whatever the file contains.
        INDAS = False

        Dim fname As FileInfo
        Dim wfnme As FileInfo
        Dim writeFS As FileStream
        Dim rstCrv As ADODB.Recordset
        Dim cmdCrv As ADODB.Command

        Dim ReadLine As String
        Dim writeSHS As StreamWriter
        Dim readSHS As StreamReader
        Dim tTaxSumm As Double
        Dim tSumSumm As Double

        Dim ExGratia, Cgwacqf10A, Cgwacqf10B, slump, Consbuildting As String
        Dim GetOnetimeInc As Double
        tSumSumm = 0
        tTaxSumm = 0
        GetOnetimeInc = 0
        ExGratia = ""
        Cgwacqf10A = ""
        Cgwacqf10B = ""
        slump = ""
        Consbuildting = ""

        rstCrv = New ADODB.Recordset
        rstCrv.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        cmdCrv = New ADODB.Command
        cmdCrv.ActiveConnection = con
        cmdCrv.CommandText = "select * from efile where code = ? and type = 'N_2020'"
        ' The same parameterised command is reopened for each tag that needs the efile row, so the
        ' code is bound once here and reused.
        cmdCrv.Parameters.Append(cmdCrv.CreateParameter("code", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 255, Trim(Glcode)))

        ' The _Dup file is opened with Append, so any leftover _Dup from an earlier failed run
        ' would end up at the front of the new output; it must not exist before this call.
        fs = New FileStream(ClientPath, FileMode.Open)
        writeFS = New FileStream(ClientPath & "_Dup", FileMode.Append)
        writeSHS = New StreamWriter(writeFS)
        readSHS = New StreamReader(fs)
        Dim IsAuditFnd As Boolean
        Dim IsBadDebtPrinted As Boolean
        Do While readSHS.Peek() > -1
            ReadLine = readSHS.ReadLine()
            ' The whole trading-account block, up to and including the DutyTaxPay line, is copied
            ' untouched. The tag checks below therefore never see lines inside it.
            If InStr(ReadLine, "<TradingAccount>", CompareMethod.Text) <> 0 Then
                Do While readSHS.Peek() > -1
                    If InStr(ReadLine, "<DutyTaxPay>", CompareMethod.Text) <> 0 Then
                        writeSHS.WriteLine(ReadLine)
                        Exit Do
                    End If
                    writeSHS.WriteLine(ReadLine)
                    ReadLine = readSHS.ReadLine()
                Loop
            ElseIf InStr(ReadLine, "<PARTA_PLIndAS>", CompareMethod.Text) <> 0 Then
                ' This is set once and never reset, so a PARTA_PLIndAS section anywhere earlier
                ' forces every later bad-debt and PAN-not-available total to 0 instead of the
                ' stored values.
                IsDispDetailExist = True
                writeSHS.WriteLine(ReadLine)
            ElseIf InStr(ReadLine, "<OthersPANNotAvlblDtl>", CompareMethod.Text) <> 0 Then
                ' Writes BadDebtAmtDtlsTotal just before the OthersPANNotAvlblDtl line. It is
                ' written only if an efile row of type N_2020 exists for Glcode, and its value
                ' comes from txt1, or is 0 after an Ind AS section.
                If Not IsBadDebtPrinted Then
                    ' ADO raises an error when Open is called on a recordset that is already open,
                    ' so each branch closes rstCrv before the next tag can reopen it.
                    rstCrv.Open(cmdCrv, , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                    If rstCrv.RecordCount > 0 Then
                        rstCrv.MoveFirst()

                        If Not IsDispDetailExist Then
                            writeSHS.WriteLine("<BadDebtAmtDtlsTotal>" & rstCrv.Fields("txt1").Value & "" & "</BadDebtAmtDtlsTotal>")
                        Else
                            writeSHS.WriteLine("<BadDebtAmtDtlsTotal>0</BadDebtAmtDtlsTotal>")
                        End If
                        ' The flag is set only when a row was found, so the OthersAmtLt1Lakh
                        ' branch knows not to write the bad-debt total a second time.
                        IsBadDebtPrinted = True
                    End If
                    rstCrv.Close()
                End If
                writeSHS.WriteLine(ReadLine)
            ElseIf InStr(ReadLine, "<OthersAmtLt1Lakh>", CompareMethod.Text) <> 0 Then
                ' Inserts the PAN-not-available total, from txt2 or 0, before the OthersAmtLt1Lakh
                ' line. It adds the bad-debt total first if the earlier branch did not emit it.
                ' For example, if no OthersPANNotAvlblDtl line came first, both totals are written
                ' here.
                rstCrv.Open(cmdCrv, , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rstCrv.RecordCount > 0 Then
                    rstCrv.MoveFirst()

                    If Not IsDispDetailExist Then
                        If Not IsBadDebtPrinted Then writeSHS.WriteLine("<BadDebtAmtDtlsTotal>" & rstCrv.Fields("txt1").Value & "" & "</BadDebtAmtDtlsTotal>")
                        writeSHS.WriteLine("<OthersPANNotAvlblDtlTotal>" & rstCrv.Fields("txt2").Value & "" & "</OthersPANNotAvlblDtlTotal>")
                    Else
                        If Not IsBadDebtPrinted Then writeSHS.WriteLine("<BadDebtAmtDtlsTotal>0</BadDebtAmtDtlsTotal>")
                        writeSHS.WriteLine("<OthersPANNotAvlblDtlTotal>0</OthersPANNotAvlblDtlTotal>")
                    End If
                    ' Resetting the flag lets a later OthersPANNotAvlblDtl occurrence emit its own
                    ' bad-debt total again.
                    IsBadDebtPrinted = False
                End If
                rstCrv.Close()
                writeSHS.WriteLine(ReadLine)
            ElseIf InStr(ReadLine, "<AmtDisall43B>", CompareMethod.Text) <> 0 Then
                ' Copies lines through the IntPayaleToFI line and inserts a zero
                ' SumPayaleLoanBrToFinComp element right after it. If that line never appears, the
                ' rest of the file is copied and nothing is inserted.
                writeSHS.WriteLine(ReadLine)

                Do While readSHS.Peek() > -1
                    ReadLine = readSHS.ReadLine()

                    If InStr(ReadLine, "<IntPayaleToFI>", CompareMethod.Text) <> 0 Then
                        writeSHS.WriteLine(ReadLine)
                        writeSHS.WriteLine("<SumPayaleLoanBrToFinComp>0</SumPayaleLoanBrToFinComp>")
                        Exit Do
                    End If
                    writeSHS.WriteLine(ReadLine)
                Loop
            ElseIf InStr(ReadLine, "<NonComp40aiiChapXVIIBAmt>", CompareMethod.Text) <> 0 Then
                ' Detection is case-insensitive, but the Binary replace renames only the
                ' exact-case tag text, on both the opening and closing tags.
                writeSHS.WriteLine(Replace(ReadLine, "NonComp40aiiChapXVIIBAmt", "NonComp40aiaChapXVIIBAmt", 1, -1, CompareMethod.Binary))
            ElseIf InStr(ReadLine, "<ScheduleDOA >", CompareMethod.Text) <> 0 Or InStr(ReadLine, "<ScheduleDOA>", CompareMethod.Text) <> 0 Then
                ' Both "<ScheduleDOA >" and "<ScheduleDOA>" open the section. IsAuditFnd limits
                ' the line removal below to the span before "</ScheduleDOA>".
                IsAuditFnd = True
                writeSHS.WriteLine(ReadLine)
            ElseIf InStr(ReadLine, "</ScheduleDOA>", CompareMethod.Text) <> 0 Then
                IsAuditFnd = False
                writeSHS.WriteLine(ReadLine)
            ElseIf IsAuditFnd And (InStr(ReadLine, "<AmtAdjOnAccOptTaxUs115BAA>", CompareMethod.Text) <> 0 Or InStr(ReadLine, "<AdjWrtnValueOnFirstDayPrvYr>", CompareMethod.Text) <> 0) Then
                ' Blanking the line without writing it drops these two elements, but only inside
                ' ScheduleDOA.
                ReadLine = ""
            ElseIf InStr(ReadLine, "<Rate45>", CompareMethod.Text) And Val(Mid(GlYear, 1, 4)) = 2020 Then
                ' When the first four characters of GlYear read as 2020, the Rate45 line and the
                ' line after it are kept. The three lines read next are discarded, and the loop
                ' resumes with the line after them.
                writeSHS.WriteLine(ReadLine)
                ReadLine = readSHS.ReadLine()
                writeSHS.WriteLine(ReadLine)
                ReadLine = readSHS.ReadLine()
                ReadLine = readSHS.ReadLine()
                ReadLine = readSHS.ReadLine()
            Else
                writeSHS.WriteLine(ReadLine)
            End If
        Loop
        ' Both streams must be closed before CopyTo. Closing flushes the writer, and it releases
        ' ClientPath, which is still open through fs.
        readSHS.Close()
        writeSHS.Close()

        ' CopyTo with overwrite True replaces the original with the corrected copy, and the
        ' temporary file is then removed.
        fname = New FileInfo(ClientPath & "_Dup")
        wfnme = fname.CopyTo(ClientPath, True)
        fname.Delete()
    End Sub

    ''' <summary>
    ''' Removes some trading-concern detail lines and, for later years, inserts a railway-assets
    ''' element. Nothing happens when the year in GlYear is below 2013.
    ''' </summary>
    Private Sub CorrTrading()
        If Val(Mid(GlYear, 1, 4)) < 2013 Then
        Else

            Dim fname As FileInfo
            Dim wfnme As FileInfo
            Dim writeFS As FileStream
            Dim ReadLine As String
            Dim writeSHS As StreamWriter
            Dim readSHS As StreamReader

            fs = New FileStream(ClientPath, FileMode.Open)
            writeFS = New FileStream(ClientPath & "_Dup", FileMode.Append)
            writeSHS = New StreamWriter(writeFS)
            readSHS = New StreamReader(fs)
            Do While readSHS.Peek() > -1
                ReadLine = readSHS.ReadLine()
                ' The match is case-insensitive and needs no angle bracket, so the first line
                ' naming TradingConcern starts the block. The block runs up to a line containing
                ' "/TradingConcern".
                If InStr(ReadLine, "TradingConcern", CompareMethod.Text) <> 0 Then
                    Do While readSHS.Peek() > -1
                        ' Lines naming any of these four fields are dropped inside the block, and
                        ' every other line, including the opening and closing lines, is kept.
                        If InStr(ReadLine, "PrevYrConsum", CompareMethod.Text) Or InStr(ReadLine, "PrevyrManfact", CompareMethod.Text) Or InStr(ReadLine, "yldFinisProd", CompareMethod.Text) Or InStr(ReadLine, "PercentYld", CompareMethod.Text) Then
                        Else
                            writeSHS.WriteLine(ReadLine)
                        End If
                        If InStr(ReadLine, "/TradingConcern", CompareMethod.Text) <> 0 Then Exit Do
                        ReadLine = readSHS.ReadLine()
                    Loop
                Else
                    ' From 2018 onward, a zero RailwayAsstsPyble element is written immediately
                    ' before each line containing TotAmtUs43b.
                    If Val(Mid(GlYear, 1, 4)) >= 2018 And InStr(ReadLine, "<TotAmtUs43b>", CompareMethod.Text) Then writeSHS.WriteLine("<RailwayAsstsPyble>0</RailwayAsstsPyble>")
                    writeSHS.WriteLine(ReadLine)
                End If
            Loop
            readSHS.Close()
            writeSHS.Close()

            fname = New FileInfo(ClientPath & "_Dup")
            wfnme = fname.CopyTo(ClientPath, True)
            fname.Delete()
        End If
    End Sub
    ''' <summary>
    ''' Appends the client's stored NOTES text as an XML comment at the end of the file. The file is
    ''' rewritten only when a ret_taxes NOTES row exists and its Notes field is not blank after
    ''' trimming.
    ''' </summary>
    Private Sub Remarks()
        Dim rstrems As ADODB.Recordset
        Dim cmdRems As ADODB.Command
        rstrems = New ADODB.Recordset
        rstrems.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        cmdRems = New ADODB.Command
        cmdRems.ActiveConnection = con
        cmdRems.CommandText = "select * from ret_taxes where code = ?  and d_type='NOTES'"
        cmdRems.Parameters.Append(cmdRems.CreateParameter("code", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 255, Trim(Glcode)))
        rstrems.Open(cmdRems, , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rstrems.RecordCount > 0 Then
            rstrems.MoveFirst()
            ' The empty-string concatenation lets Trim work on the field value before the blank
            ' check.
            If Trim(rstrems.Fields("Notes").Value & "") <> "" Then

                Dim fname, wfnme As FileInfo
                Dim writeFS As FileStream
                Dim ReadLine As String
                Dim writeSHS As StreamWriter
                Dim readSHS As StreamReader

                fs = New FileStream(ClientPath, FileMode.Open)
                writeFS = New FileStream(ClientPath & "_Dup", FileMode.Append)
                writeSHS = New StreamWriter(writeFS)
                readSHS = New StreamReader(fs)
                ' The existing file is copied over unchanged, so the note lands after the last
                ' original line, including the root closing tag.
                Do While readSHS.Peek() > -1
                    ReadLine = readSHS.ReadLine()
                    writeSHS.WriteLine(ReadLine)
                Loop
                writeSHS.WriteLine("<!-- NOTES ON RETURN")

                ' XML comments may not contain "--", so it is replaced twice: for "---", the first
                ' pass gives "- --" and the second gives "- - -".
                writeSHS.WriteLine("Notes: " & Replace(Replace(Trim(rstrems.Fields("Notes").Value & ""), "--", "- -"), "--", "- -") & " -->")
                readSHS.Close()
                writeSHS.Close()

                fname = New FileInfo(ClientPath & "_Dup")
                wfnme = fname.CopyTo(ClientPath, True)
                fname.Delete()
            End If
        End If
        rstrems.Close()
        rstrems = Nothing
    End Sub
    ''' <summary>
    ''' Pads a zero PIN code to six zeros and, for years from 2013, drops every line mentioning
    ''' 115JD or Sec115JC.
    ''' </summary>
    Private Sub edfunGeneral_PIN()

        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fname As FileInfo
        Dim wfnme As FileInfo
        Dim writeFS As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim ReadLine As String
        Dim writeSHS As New StreamWriter(writeFS)
        Dim readSHS As New StreamReader(fs)
        Do While readSHS.Peek() > -1
            ReadLine = readSHS.ReadLine()
            ' The comparison uses the trimmed line, but Replace runs on the untrimmed one, so the
            ' line's original indentation is kept.
            If Trim(ReadLine) = "<ITRForm:PinCode>0</ITRForm:PinCode>" Then
                writeSHS.WriteLine(Replace(ReadLine, "<ITRForm:PinCode>0</ITRForm:PinCode>", "<ITRForm:PinCode>000000</ITRForm:PinCode>", 1, -1, CompareMethod.Binary))
            ElseIf (InStr(ReadLine, "115JD", CompareMethod.Text) Or InStr(ReadLine, "Sec115JC", CompareMethod.Text)) And Val(Mid(GlYear, 1, 4)) >= 2013 Then
            Else
                writeSHS.WriteLine(ReadLine)
            End If
        Loop
        readSHS.Close()
        writeSHS.Close()


        fname = New FileInfo(ClientPath & "_Dup")
        wfnme = fname.CopyTo(ClientPath, True)
        fname.Delete()

    End Sub
    ''' <summary>
    ''' Searches for a TaxPaid line whose next line contains StartStr, writes only that next line to
    ''' the _Dup file, and stops. The file is never copied back, so ClientPath is left as it was.
    ''' </summary>
    Private Sub edfunGeneral_BAL(ByVal StartStr As String)


        fs = New FileStream(ClientPath, FileMode.Open)

        Dim writeFS As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim ReadLine As String
        Dim writeSHS As New StreamWriter(writeFS)
        Dim readSHS As New StreamReader(fs)
        Do While readSHS.Peek() > -1
            ReadLine = readSHS.ReadLine()
            ' The line read after a TaxPaid line is consumed here. If it does not match StartStr,
            ' it is not itself checked for TaxPaid.
            If InStr(ReadLine, "<TaxPaid>", CompareMethod.Text) Then
                ReadLine = readSHS.ReadLine()
                If InStr(ReadLine, StartStr, CompareMethod.Text) Then
                    writeSHS.WriteLine(ReadLine)
                    Exit Do
                End If
            End If
        Loop
        readSHS.Close()
        writeSHS.Close()


    End Sub
    ''' <summary>
    ''' Repairs the tags produced by the edfunGeneral_ITR* prefixing. For example, "&lt;/Code&gt;"
    ''' had become "&lt;ITRForm:/Code&gt;", and the Replace below makes it "&lt;/ITRForm:Code&gt;".
    ''' </summary>
    Private Sub edfunGeneral_ITR1()

        fs = New FileStream(ClientPath, FileMode.Open)

        Dim fname As FileInfo
        Dim wfnme As FileInfo
        Dim writeFS As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim ReadLine As String
        Dim writeSHS As New StreamWriter(writeFS)
        Dim readSHS As New StreamReader(fs)
        Do While readSHS.Peek() > -1
            ReadLine = readSHS.ReadLine()
            ' The old root closing tag "</ITR>" arrives as "<ITRForm:/ITR>" and becomes the
            ' closing tag of the new ITRETURN:ITR root. These exact-match checks need the line to
            ' have no extra spaces.
            If ReadLine = "<ITRForm:/ITR>" Then
                ReadLine = "</ITRETURN:ITR>"
            End If
            ' These two checks match only lines indented by exactly two spaces. They move the ITR6
            ' element to the ITR6FORM prefix.
            If ReadLine = "  <ITRForm:ITR6>" Then
                ReadLine = "  <ITR6FORM:ITR6>"
            End If
            If ReadLine = "  <ITRForm:/ITR6>" Then
                ReadLine = "  </ITR6FORM:ITR6>"
            End If
            ' Drops lines that are only "<ITRForm:>" after trimming. From 2017 it also drops any
            ' line mentioning WTProvision.
            If ((InStr(ReadLine, "WTProvision", CompareMethod.Text) And Val(Mid(GlYear, 1, 4)) >= 2017) Or Trim(ReadLine) = "<ITRForm:>") Then
            Else
                writeSHS.WriteLine(Replace(ReadLine, "<ITRForm:/", "</ITRForm:", 1, -1, CompareMethod.Binary))
            End If
        Loop
        readSHS.Close()
        writeSHS.Close()

        fname = New FileInfo(ClientPath & "_Dup")
        wfnme = fname.CopyTo(ClientPath, True)
        fname.Delete()

    End Sub
    ''' <summary>
    ''' Keeps the first line, writes a new ITRETURN:ITR root start tag with its namespace
    ''' declarations, and discards the file's second line, the old root start tag. It then prefixes
    ''' every "&lt;" in the remaining lines with "ITRForm:".
    ''' </summary>
    Private Sub edfunGeneral_ITR()
        fs = New FileStream(ClientPath, FileMode.Open)

        Dim fname As FileInfo
        Dim wfnme As FileInfo
        Dim writeFS As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim ReadLine As String
        Dim writeSHS As New StreamWriter(writeFS)
        Dim readSHS As New StreamReader(fs)
        ReadLine = readSHS.ReadLine()
        writeSHS.WriteLine(ReadLine)
        ReadLine = "<ITRETURN:ITR xsi:schemaLocation=""http://incometaxindiaefiling.gov.in/main CorpITRMain.xsd"" xmlns:ITRForm=""http://incometaxindiaefiling.gov.in/Corpmaster"" xmlns:ITR5FORM=""http://incometaxindiaefiling.gov.in/ITR5"" xmlns:ITR6FORM=""http://incometaxindiaefiling.gov.in/ITR6"" xmlns:ITR8FORM=""http://incometaxindiaefiling.gov.in/ITR8"" xmlns:ITRETURN=""http://incometaxindiaefiling.gov.in/main"" xmlns:xsi = ""http://www.w3.org/2001/XMLSchema-instance""> "
        writeSHS.WriteLine(ReadLine)
        ' The read result is thrown away on purpose, so the original root start tag is dropped and
        ' not prefixed.
        ReadLine = readSHS.ReadLine()
        Do While readSHS.Peek() > -1
            ReadLine = readSHS.ReadLine()
            ' The Binary replace hits every "<" on the line, closing tags included. For example,
            ' "<Code>1</Code>" becomes "<ITRForm:Code>1<ITRForm:/Code>", which edfunGeneral_ITR1
            ' later repairs.
            writeSHS.WriteLine(Replace(ReadLine, "<", "<ITRForm:", 1, -1, CompareMethod.Binary))
        Loop
        readSHS.Close()
        writeSHS.Close()


        fname = New FileInfo(ClientPath & "_Dup")
        wfnme = fname.CopyTo(ClientPath, True)
        fname.Delete()
    End Sub

    ''' <summary>
    ''' Works the same way as edfunGeneral_ITR, differing only in the schema file named in the
    ''' root's schemaLocation.
    ''' </summary>
    Private Sub edfunGeneral_ITR_2008()
        fs = New FileStream(ClientPath, FileMode.Open)

        Dim fname As FileInfo
        Dim wfnme As FileInfo
        Dim writeFS As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim ReadLine As String
        Dim writeSHS As New StreamWriter(writeFS)
        Dim readSHS As New StreamReader(fs)
        ReadLine = readSHS.ReadLine()
        writeSHS.WriteLine(ReadLine)
        ReadLine = "<ITRETURN:ITR xsi:schemaLocation=""http://incometaxindiaefiling.gov.in/main CorpITRMain08.xsd"" xmlns:ITRForm=""http://incometaxindiaefiling.gov.in/Corpmaster"" xmlns:ITR5FORM=""http://incometaxindiaefiling.gov.in/ITR5"" xmlns:ITR6FORM=""http://incometaxindiaefiling.gov.in/ITR6"" xmlns:ITR8FORM=""http://incometaxindiaefiling.gov.in/ITR8"" xmlns:ITRETURN=""http://incometaxindiaefiling.gov.in/main"" xmlns:xsi = ""http://www.w3.org/2001/XMLSchema-instance""> "
        writeSHS.WriteLine(ReadLine)
        ReadLine = readSHS.ReadLine()
        Do While readSHS.Peek() > -1
            ReadLine = readSHS.ReadLine()
            writeSHS.WriteLine(Replace(ReadLine, "<", "<ITRForm:", 1, -1, CompareMethod.Binary))
        Loop
        readSHS.Close()
        writeSHS.Close()


        fname = New FileInfo(ClientPath & "_Dup")
        wfnme = fname.CopyTo(ClientPath, True)
        fname.Delete()
    End Sub
    ''' <summary>
    ''' Works the same way as edfunGeneral_ITR, with a different schemaLocation schema file in the
    ''' new root tag.
    ''' </summary>
    Private Sub edfunGeneral_ITR_2009()
        fs = New FileStream(ClientPath, FileMode.Open)

        Dim fname As FileInfo
        Dim wfnme As FileInfo
        Dim writeFS As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim ReadLine As String
        Dim writeSHS As New StreamWriter(writeFS)
        Dim readSHS As New StreamReader(fs)
        ReadLine = readSHS.ReadLine()
        writeSHS.WriteLine(ReadLine)
        ReadLine = "<ITRETURN:ITR xsi:schemaLocation=""http://incometaxindiaefiling.gov.in/main CorpITRMain09.xsd"" xmlns:ITRForm=""http://incometaxindiaefiling.gov.in/Corpmaster"" xmlns:ITR5FORM=""http://incometaxindiaefiling.gov.in/ITR5"" xmlns:ITR6FORM=""http://incometaxindiaefiling.gov.in/ITR6"" xmlns:ITR8FORM=""http://incometaxindiaefiling.gov.in/ITR8"" xmlns:ITRETURN=""http://incometaxindiaefiling.gov.in/main"" xmlns:xsi = ""http://www.w3.org/2001/XMLSchema-instance""> "
        writeSHS.WriteLine(ReadLine)
        ReadLine = readSHS.ReadLine()
        Do While readSHS.Peek() > -1
            ReadLine = readSHS.ReadLine()
            writeSHS.WriteLine(Replace(ReadLine, "<", "<ITRForm:", 1, -1, CompareMethod.Binary))
        Loop
        readSHS.Close()
        writeSHS.Close()


        fname = New FileInfo(ClientPath & "_Dup")
        wfnme = fname.CopyTo(ClientPath, True)
        fname.Delete()
    End Sub
    ''' <summary>
    ''' Works like edfunGeneral_ITR, except that the first line is replaced, not kept, and the root
    ''' tag declares no ITR8FORM namespace.
    ''' </summary>
    Private Sub edfunGeneral_ITR_2010()

        fs = New FileStream(ClientPath, FileMode.Open)

        Dim fname As FileInfo
        Dim wfnme As FileInfo
        Dim writeFS As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim ReadLine As String
        Dim writeSHS As New StreamWriter(writeFS)
        Dim readSHS As New StreamReader(fs)
        ReadLine = readSHS.ReadLine()
        ' The original first line is read and discarded, and a fixed UTF-8 XML declaration is
        ' written in its place.
        ReadLine = "<?xml version=""1.0"" encoding=""UTF-8""?>"
        writeSHS.WriteLine(ReadLine)
        ReadLine = "<ITRETURN:ITR xsi:schemaLocation=""http://incometaxindiaefiling.gov.in/main CorpITRMain10.xsd"" xmlns:ITRForm=""http://incometaxindiaefiling.gov.in/Corpmaster"" xmlns:ITR5FORM=""http://incometaxindiaefiling.gov.in/ITR5"" xmlns:ITR6FORM=""http://incometaxindiaefiling.gov.in/ITR6"" xmlns:ITRETURN=""http://incometaxindiaefiling.gov.in/main"" xmlns:xsi = ""http://www.w3.org/2001/XMLSchema-instance""> "
        writeSHS.WriteLine(ReadLine)
        ReadLine = readSHS.ReadLine()
        Do While readSHS.Peek() > -1
            ReadLine = readSHS.ReadLine()
            writeSHS.WriteLine(Replace(ReadLine, "<", "<ITRForm:", 1, -1, CompareMethod.Binary))
        Loop
        readSHS.Close()
        writeSHS.Close()

        fname = New FileInfo(ClientPath & "_Dup")
        wfnme = fname.CopyTo(ClientPath, True)
        fname.Delete()
    End Sub
    ''' <summary>
    ''' Works the same way as the 2010 routine, with attributes reordered and a different
    ''' schemaLocation value in the root tag.
    ''' </summary>
    Private Sub edfunGeneral_ITR_2011()

        fs = New FileStream(ClientPath, FileMode.Open)

        Dim fname As FileInfo
        Dim wfnme As FileInfo
        Dim writeFS As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim ReadLine As String
        Dim writeSHS As New StreamWriter(writeFS)
        Dim readSHS As New StreamReader(fs)
        ' Reading the first line only moves past it; the fixed declaration written next stands in
        ' for it.
        ReadLine = readSHS.ReadLine()
        ReadLine = "<?xml version=""1.0"" encoding=""UTF-8""?>"
        writeSHS.WriteLine(ReadLine)
        ReadLine = "<ITRETURN:ITR xmlns:ITRForm =""http://incometaxindiaefiling.gov.in/Corpmaster"" xmlns:ITR5FORM = ""http://incometaxindiaefiling.gov.in/ITR5"" xmlns:ITR6FORM = ""http://incometaxindiaefiling.gov.in/ITR6"" xmlns:ITRETURN = ""http://incometaxindiaefiling.gov.in/main"" xmlns:xsi = ""http://www.w3.org/2001/XMLSchema-instance"" xsi:schemaLocation=""http://incometaxindiaefiling.gov.in/main C:\u01\itportal\itr\schema\AY11-12\CorpITRMain11.xsd"">"
        writeSHS.WriteLine(ReadLine)
        ReadLine = readSHS.ReadLine()
        Do While readSHS.Peek() > -1
            ReadLine = readSHS.ReadLine()
            writeSHS.WriteLine(Replace(ReadLine, "<", "<ITRForm:", 1, -1, CompareMethod.Binary))
        Loop
        readSHS.Close()
        writeSHS.Close()

        fname = New FileInfo(ClientPath & "_Dup")
        wfnme = fname.CopyTo(ClientPath, True)
        fname.Delete()

    End Sub
    ''' <summary>
    ''' Works the same way as the 2010 routine, and its root tag also declares the ITR8FORM
    ''' namespace.
    ''' </summary>
    Private Sub edfunGeneral_ITR_2012()
        fs = New FileStream(ClientPath, FileMode.Open)

        Dim fname As FileInfo
        Dim wfnme As FileInfo
        Dim writeFS As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim ReadLine As String
        Dim writeSHS As New StreamWriter(writeFS)
        Dim readSHS As New StreamReader(fs)
        ReadLine = readSHS.ReadLine()
        ReadLine = "<?xml version=""1.0"" encoding=""UTF-8""?>"
        writeSHS.WriteLine(ReadLine)
        ReadLine = "<ITRETURN:ITR xsi:schemaLocation=""http://incometaxindiaefiling.gov.in/main CorpITRMain12.xsd"" xmlns:ITRForm =""http://incometaxindiaefiling.gov.in/Corpmaster"" xmlns:ITR5FORM = ""http://incometaxindiaefiling.gov.in/ITR5"" xmlns:ITR6FORM = ""http://incometaxindiaefiling.gov.in/ITR6"" xmlns:ITR8FORM = ""http://incometaxindiaefiling.gov.in/ITR8"" xmlns:ITRETURN = ""http://incometaxindiaefiling.gov.in/main"" xmlns:xsi = ""http://www.w3.org/2001/XMLSchema-instance"">"
        writeSHS.WriteLine(ReadLine)
        ' The second line, the old root start tag, is skipped here, as in the other variants.
        ReadLine = readSHS.ReadLine()
        Do While readSHS.Peek() > -1
            ReadLine = readSHS.ReadLine()
            writeSHS.WriteLine(Replace(ReadLine, "<", "<ITRForm:", 1, -1, CompareMethod.Binary))
        Loop
        readSHS.Close()
        writeSHS.Close()


        fname = New FileInfo(ClientPath & "_Dup")
        wfnme = fname.CopyTo(ClientPath, True)
        fname.Delete()
    End Sub

End Class
