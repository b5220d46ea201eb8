' Appends an XML fragment for the balance sheet ("BAL"), profit and loss ("PL") or other
' information ("OI") to the file at ClientPath & "_Dup", built from the ret_taxauditnew rows for
' Glcode in pslno order. Each row becomes one element, indented according to which descr column is
' filled. A leaf row is written with its figure. A group row writes only its opening tag and keeps
' the closing tag until a later row carrying headbreak writes it. Flags and MySpace carry state
' between rows, so that wrappers opened by one marker row are closed by a later row.
Option Strict Off
Option Explicit On

Imports ADODB
Imports System.IO

Partial Public Class frmITR6
	Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Only "BAL", "PL" and "OI" choose a query. Each call appends to the end of the file, so the
    ''' order in which callers invoke this for each section sets the order of the XML.
    ''' </summary>
    Public Sub F_BSXML_13(ByVal TempType As String)
        ' FileMode.Append creates the file if it is missing and otherwise writes after the
        ' existing content.
        Dim aFile10 As New System.IO.FileStream(ClientPath & "_Dup", System.IO.FileMode.Append)
        ' mLine and mCol are used only to cut the amount out of a Reserve1 element.
        Dim mLine As Integer = 0
        Dim mCol As Integer = 0
        Dim Data_Stream2 As New System.IO.StreamWriter(aFile10)
        Try
        ' Hold the pending closing tags for group rows at indent levels 1 to 4. They persist
        ' across rows until a headbreak row writes them.
        Dim StrFirst, StrSecond, StrThird, StrFourth As String
        StrFirst = ""
        StrSecond = ""
        StrThird = ""
        StrFourth = ""
        Dim StrTot As String
        Dim SpaceLen As Double
        Dim Prop41 As Boolean
        Dim rs As ADODB.Recordset
        Dim Rs1 As ADODB.Recordset
        Dim MySpace As String = ""
        Dim Str40 As Boolean
        Str40 = False
        Dim Str43 As Boolean
        Str43 = False
        Dim StrExciseVAT As Boolean
        StrExciseVAT = False
        Prop41 = False
        Dim StrPro As Boolean
        StrPro = False
        StrTot = ""
        rs = New ADODB.Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If TempType = "BAL" Then
            ' Single quotes in Glcode are doubled so that the code stays inside the SQL string
            ' literal.
            rs.Open("select * from ret_taxauditnew where (d_type = 'BS_6' and code = '" & Replace(Trim(Glcode), "'", "''") & "') order by pslno", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        ElseIf TempType = "PL" Then
            rs.Open("select * from ret_taxauditnew where (d_type = 'PL_6' and code = '" & Replace(Trim(Glcode), "'", "''") & "') order by pslno", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        ElseIf TempType = "OI" Then
            ' For "OI", rows with an empty xmlhead are excluded.
            rs.Open("select * from ret_taxauditnew where (d_type = 'OI_6' and code = '" & Replace(Trim(Glcode), "'", "''") & "' and (xmlhead <>'')) order by pslno", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        End If
        ' The first four characters of GlYear are read as a year, so "2017-18" gives 2017. Only
        ' the first row returned is inspected, and any extra zero elements are written before it.
        If Val(Mid(GlYear, 1, 4)) >= 2017 And TempType = "OI" AndAlso rs.RecordCount > 0 Then
            If rs.Fields("xmlhead").Value & "" = "NonComp40aiiiChapXVIIBAmt" Then
                Data_Stream2.WriteLine("<NonComp40aibChapXVIIBAmt>0</NonComp40aibChapXVIIBAmt>")
            End If
            If rs.Fields("xmlhead").Value & "" = "ProfTaxAmtUs41" Then
                Data_Stream2.WriteLine("<DeemedProfUs33AB>0</DeemedProfUs33AB>")
                Data_Stream2.WriteLine("<DeemedProfUs33ABA>0</DeemedProfUs33ABA>")
                Data_Stream2.WriteLine("<DeemedProfUs33AC>0</DeemedProfUs33AC>")
            End If
        End If
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            Do While rs.EOF = False
                StrTot = ""
                SpaceLen = 0
                ' The first non-empty descr column sets the indent: descr1 gives 11 spaces, descr2
                ' 13, descr3 15 and descr4 17. A row with none of them gets no indent.
                If rs.Fields("descr1").Value & "" <> "" Then
                    SpaceLen = 11
                ElseIf rs.Fields("descr2").Value & "" <> "" Then
                    SpaceLen = 13
                ElseIf rs.Fields("descr3").Value & "" <> "" Then
                    SpaceLen = 15
                ElseIf rs.Fields("descr4").Value & "" <> "" Then
                    SpaceLen = 17
                End If
                ' For example, a descr1 row with xmlhead "Sales" starts as eleven spaces followed
                ' by "<Sales>".
                StrTot = Space(SpaceLen) & "<" & Trim(rs.Fields("xmlhead").Value & "") & ">"
                ' A row is closed on one line when fig is false, when xmlhead starts with "TOT",
                ' or when xmlhead is one of the listed totals. TotShortTermLoanAdv is left open
                ' even though it starts with "Tot".
                If ((rs.Fields("fig").Value & "" = False Or UCase(Strings.Left(Trim(rs.Fields("xmlhead").Value & ""), 3)) = "TOT") Or (UCase(Trim(rs.Fields("xmlhead").Value & "")) = "NETBLOCK") Or (UCase(Trim(rs.Fields("xmlhead").Value & "")) = "PBT") Or (UCase(Trim(rs.Fields("xmlhead").Value & "")) = "PBIDTA") Or (UCase(Trim(rs.Fields("xmlhead").Value & "")) = "PROFITAFTERTAX") Or (UCase(Trim(rs.Fields("xmlhead").Value & "")) = "AMTAVLAPPR") Or (UCase(Trim(rs.Fields("xmlhead").Value & "")) = UCase("ProprietorAccBalTrf")) Or (UCase(Trim(rs.Fields("xmlhead").Value & "")) = UCase("PartnerAccBalTrf")) Or (UCase(Trim(rs.Fields("xmlhead").Value & "")) = UCase("BalToBalSheet")) Or (UCase(Trim(rs.Fields("xmlhead").Value & "")) = UCase("OtherResrvTotal"))) And (UCase(Trim(rs.Fields("xmlhead").Value & "")) <> UCase("TotShortTermLoanAdv")) Then
                    ' Val turns an empty or non-numeric figure into 0, so "<Sales>0</Sales>" is
                    ' written rather than an empty element.
                    StrTot = StrTot & Val(rs.Fields("figure").Value & "") & "</" & Trim(rs.Fields("xmlhead").Value & "") & ">"
                Else
                    ' A group row keeps only its opening tag in StrTot. Its closing tag is stored
                    ' in the slot for its level, with the same indentation.
                    If Trim(rs.Fields("descr1").Value & "") <> "" Then
                        StrFirst = "           </" & Trim(rs.Fields("xmlhead").Value & "") & ">"
                    ElseIf Trim(rs.Fields("descr2").Value & "") <> "" Then
                        StrSecond = "             </" & Trim(rs.Fields("xmlhead").Value & "") & ">"
                    ElseIf Trim(rs.Fields("descr3").Value & "") <> "" Then
                        StrThird = "               </" & Trim(rs.Fields("xmlhead").Value & "") & ">"
                    ElseIf Trim(rs.Fields("descr4").Value & "") <> "" Then
                        StrFourth = "                 </" & Trim(rs.Fields("xmlhead").Value & "") & ">"
                    End If
                End If
                ' Assets is closed before the TotalAssets line itself is written.
                If InStr(1, StrTot, "<TotalAssets>", CompareMethod.Text) And TempType = "BAL" Then
                    Data_Stream2.WriteLine("       </Assets>")
                End If
                ' Freight ends the DutyTaxPay wrapper that Purchases opened and removes the extra
                ' indent.
                If InStr(1, StrTot, "<Freight>", CompareMethod.Text) And TempType = "PL" Then
                    Data_Stream2.WriteLine("           </DutyTaxPay>")
                    Prop41 = False
                    MySpace = ""
                End If
                If InStr(1, StrTot, "<AmtDisallUs40>", CompareMethod.Text) And TempType = "OI" Then
                    Str40 = True
                End If
                ' Str40 stays set from the AmtDisallUs40 row until a level-2 headbreak. Until
                ' then, Mid(StrTot, 3) drops the first two spaces of each line, except on the
                ' AmtDisallUs40PyNowAll line.
                If Str40 = True Then
                    If InStr(1, StrTot, "<AmtDisallUs40PyNowAll>", CompareMethod.Text) And TempType = "OI" Then
                        Data_Stream2.WriteLine(StrTot)
                    Else
                        Data_Stream2.WriteLine(Mid(StrTot, 3))
                    End If
                ElseIf InStr(1, StrTot, "<MethodOfAcct>", CompareMethod.Text) And TempType = "OI" Then
                    ' The MethodOfAcct row is replaced by two generated elements taken from the
                    ' OI_6 rows with slno below 3. "Cash System" in the first row gives CASH,
                    ' anything else gives MERC. "Yes" in the second row gives Y, anything else
                    ' gives N.
                    Rs1 = New ADODB.Recordset
                    Rs1.Open("select * from ret_taxauditnew where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'OI_6' and slno < 3 order by slno", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                    If Rs1.RecordCount > 0 Then
                        Rs1.MoveFirst()
                        If Not IsDBNull(Rs1.Fields("Figure").Value & "") Then
                            If Trim(Rs1.Fields("Figure").Value & "") = "Cash System" Then
                                Data_Stream2.WriteLine("           <MethodOfAcct>CASH</MethodOfAcct>")
                            Else
                                Data_Stream2.WriteLine("           <MethodOfAcct>MERC</MethodOfAcct>")
                            End If
                        Else
                            Data_Stream2.WriteLine("           <MethodOfAcct>MERC</MethodOfAcct>")
                        End If
                        Rs1.MoveNext()
                        If Not IsDBNull(Rs1.Fields("Figure").Value & "") Then
                            If Trim(Rs1.Fields("Figure").Value & "") = "Yes" Then
                                Data_Stream2.WriteLine("           <ChangeInAcctMethFlg>Y</ChangeInAcctMethFlg>")
                            Else
                                Data_Stream2.WriteLine("           <ChangeInAcctMethFlg>N</ChangeInAcctMethFlg>")
                            End If
                        Else
                            Data_Stream2.WriteLine("           <ChangeInAcctMethFlg>N</ChangeInAcctMethFlg>")
                        End If
                    Else
                        Data_Stream2.WriteLine("           <MethodOfAcct>MERC</MethodOfAcct>")
                        Data_Stream2.WriteLine("           <ChangeInAcctMethFlg>N</ChangeInAcctMethFlg>")
                    End If
                    Rs1.Close()
                    Rs1 = Nothing
                    ' The row is advanced here as well as at the end of the loop. The headbreak
                    ' and marker checks below therefore read the following row, and that row is
                    ' then passed over without being written.
                    rs.MoveNext()
                ElseIf Mid(Trim(StrTot), 1, Len("<Reserve1>")) = "<Reserve1>" Then
                    mLine = 10
                    mCol = InStr(Trim(StrTot), "</Reserve1>", CompareMethod.Text)
                    If mCol > mLine Then
                        If Val(Mid(Trim(StrTot), mLine + 1, mCol - mLine - 1)) <> 0 Then
                            Data_Stream2.WriteLine(MySpace & "<OtherResrvDtls>")
                            ' descr4 gives the reserve's Nature unless it is empty or "__". It is
                            ' XML-escaped because it is free text.
                            If (Trim(rs.Fields("descr4").Value & "") <> "") And (Trim(rs.Fields("descr4").Value & "") <> "__") Then
                                Data_Stream2.WriteLine(MySpace & "<Nature>" & System.Security.SecurityElement.Escape(Trim(rs.Fields("descr4").Value & "")) & "</Nature>")
                            Else
                                Data_Stream2.WriteLine(MySpace & "<Nature>Other Reserve</Nature>")
                            End If
                            ' Both tags are renamed, so the line becomes "<Amount>500</Amount>".
                            Data_Stream2.WriteLine(MySpace & Replace(StrTot, "Reserve1", "Amount"))
                            Data_Stream2.WriteLine(MySpace & "</OtherResrvDtls>")
                        End If
                    End If
                Else
                    ' The bare OtherResrvDtls group tag is skipped because each Reserve1 row
                    ' writes its own OtherResrvDtls wrapper.
                    If Trim(StrTot) <> "<OtherResrvDtls>" Then
                        Data_Stream2.WriteLine(MySpace & StrTot)
                    End If
                End If

                ' These marker rows open their wrapper after their own line is written. MySpace
                ' then indents the rows that follow by two spaces until a level-2 headbreak closes
                ' the wrapper.
                If InStr(1, StrTot, "<AmtDisallUs43BPyNowAll>", CompareMethod.Text) And TempType = "OI" Then
                    Data_Stream2.WriteLine(Space(SpaceLen) & "  <AmtUs43B>")
                    Str43 = True
                    MySpace = "  "
                End If
                If InStr(1, StrTot, "<AmtDisall43B>", CompareMethod.Text) And TempType = "OI" Then
                    Data_Stream2.WriteLine(Space(SpaceLen) & "  <AmtUs43B>")
                    Str43 = True
                    MySpace = "  "
                End If
                If InStr(1, StrTot, "<AmtExciseCustomsVATOutstanding>", CompareMethod.Text) And TempType = "OI" Then
                    Data_Stream2.WriteLine(Space(SpaceLen) & "  <ExciseCustomsVAT>")
                    StrExciseVAT = True
                    MySpace = "  "
                End If
                ' This closes the ExciseCustomsVAT opened at RatesTaxesPays only while StrPro is
                ' set, so a PL section without RatesTaxesPays writes no closing tag here.
                If InStr(1, StrTot, "<TotExciseCustomsVAT>", CompareMethod.Text) And TempType = "PL" And StrPro = True Then
                    Data_Stream2.WriteLine("             </ExciseCustomsVAT>")
                    StrPro = False
                    MySpace = ""
                End If
                ' The equity total ends the first half of the balance sheet and opens Assets,
                ' which TotalAssets later closes.
                If InStr(1, StrTot, "<TotEquityAndLiabilities>", CompareMethod.Text) And TempType = "BAL" Then
                    Data_Stream2.WriteLine("       </EquityAndLiablities>")
                    Data_Stream2.WriteLine("       <Assets>")
                End If
                If InStr(1, StrTot, "<TotMiscAdjust>", CompareMethod.Text) And TempType = "BAL" Then
                    Data_Stream2.WriteLine("           </MiscAdjust>")
                End If
                ' The credits total switches the PL output from credits to the debits wrappers.
                ' PBT later closes DebitPlAcnt, and BalToBalSheet closes the rest.
                If InStr(1, StrTot, "<TotCreditsToPL>", CompareMethod.Text) And TempType = "PL" Then
                    Data_Stream2.WriteLine("       </CreditsToPL>")
                    Data_Stream2.WriteLine("       <DebitsToPLFor6>")
                    Data_Stream2.WriteLine("       <DebitPlAcnt>")
                End If
                If InStr(1, StrTot, "<Purchases>", CompareMethod.Text) And TempType = "PL" Then
                    Data_Stream2.WriteLine("           <DutyTaxPay>")
                    Prop41 = True
                    MySpace = "  "
                End If
                If InStr(1, StrTot, "<RatesTaxesPays>", CompareMethod.Text) And TempType = "PL" Then
                    Data_Stream2.WriteLine("             <ExciseCustomsVAT>")
                    StrPro = True
                    MySpace = "  "
                End If
                If InStr(1, StrTot, "<PBT>", CompareMethod.Text) And TempType = "PL" Then
                    Data_Stream2.WriteLine("       </DebitPlAcnt>")
                    Data_Stream2.WriteLine("       <TaxProvApprFor6>")
                End If
                If InStr(1, StrTot, "<BalToBalSheet>", CompareMethod.Text) And TempType = "PL" Then
                    Data_Stream2.WriteLine("       </TaxProvApprFor6>")
                    Data_Stream2.WriteLine("       </DebitsToPLFor6>")
                End If
                ' A headbreak closes the group one level above the current row's indent. A level-2
                ' row (13) closes the pending level-1 tag, and a level-3 row (15) closes level 2.
                ' A level-4 row (17) closes level 4 if one is pending, otherwise level 3.
                If rs.Fields("headbreak").Value & "" = True Then
                    If SpaceLen = 13 Then
                        ' At level 2, an active special wrapper is closed first, and only one of
                        ' them per headbreak. The AmtDisallUs40 closing tag is written in place of
                        ' StrFirst.
                        If Str40 = True Then
                            Str40 = False
                            Data_Stream2.WriteLine("           </AmtDisallUs40>")
                        ElseIf Str43 = True Then
                            Str43 = False
                            Data_Stream2.WriteLine(Space(SpaceLen) & "  </AmtUs43B>")
                            Data_Stream2.WriteLine(StrFirst)
                            MySpace = ""
                        ElseIf StrExciseVAT = True Then
                            StrExciseVAT = False
                            Data_Stream2.WriteLine(Space(SpaceLen) & "  </ExciseCustomsVAT>")
                            Data_Stream2.WriteLine(StrFirst)
                            MySpace = ""
                        ElseIf Prop41 = True Or StrPro = True Then
                            Data_Stream2.WriteLine("  " & StrFirst)
                        Else
                            Data_Stream2.WriteLine(StrFirst)
                        End If
                    ElseIf SpaceLen = 15 Then
                        If StrSecond <> "" Then
                            Data_Stream2.WriteLine(StrSecond)
                        End If
                        ' StrSecond is cleared after use. StrFirst is not, so the same level-1
                        ' closing tag can be written again at later headbreaks until another group
                        ' row replaces it.
                        StrSecond = ""
                    ElseIf SpaceLen = 17 Then
                        If StrFourth <> "" Then
                            Data_Stream2.WriteLine(StrFourth)
                            StrFourth = ""
                        Else
                            Data_Stream2.WriteLine(StrThird)
                            ' Closing a loan-details group also closes the loan wrapper that
                            ' encloses it.
                            If Trim(StrThird) = "</LTLoanAdvDtls>" Then
                                Data_Stream2.WriteLine("          </LongTrmLoanAdv>")
                            ElseIf Trim(StrThird) = "</STLoanAdvDtls>" Then
                                Data_Stream2.WriteLine("          </TotShortTermLoanAdv>")
                            End If
                            StrThird = ""
                        End If
                    End If
                End If
                rs.MoveNext()
            Loop
        End If
        rs.Close()
        rs = Nothing
        Finally
        ' The writer is closed even when an exception occurs, which flushes buffered lines to the
        ' file. The exception still propagates because there is no Catch.
        Data_Stream2.Close()
        End Try
    End Sub
End Class
