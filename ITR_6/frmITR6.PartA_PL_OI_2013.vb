' Appends one section of an XML return to the file named by ClientPath plus "_Dup", building it
' row by row from ret_taxauditnew rows for the current GLcode. F_PLXML_13 picks the balance sheet,
' profit and loss or other-information rows from TempType and walks them in pslno order. Each row
' becomes either a leaf element with its figure or the opening tag of a group whose closing tag is
' kept for later. Rows flagged headbreak emit the pending closing tags, and head names such as
' TotFundSrc, Purchases or PBT emit fixed wrapper tags. GlYear, read as its first four digits,
' turns year-specific elements on and off.
Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports ADODB
Partial Public Class frmITR6
    Inherits Form

    ''' <summary>
    ''' TempType is "BAL", "PL" or "OI" and picks d_type BS_6, PL_6 or OI_6. Relies on the form's
    ''' con connection and the GLcode, GlYear and ClientPath fields, and may set OI14A.
    ''' </summary>
    Public Sub F_PLXML_13(ByVal TempType As String)
        Dim CellPos As Integer = 0
        Dim EndPos As Integer = 0
        ' Append mode keeps whatever is already in the file and adds this section at its end.
        ' W.Close at the end also closes this stream.
        Dim FilePL As FileStream = New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim rsRepTable As ADODB.Recordset
        Dim W As StreamWriter = New StreamWriter(FilePL)
        ' Pending closing tags for open groups at indent levels 11, 13, 15 and 17. Each is
        ' overwritten when a new group header appears at its level and is written out when a later
        ' row carries headbreak.
        Dim H1 As String = ""
        Dim H2 As String = ""
        Dim H3 As String = ""
        Dim H4 As String = ""
        ' Indentation in spaces for the current row: 11, 13, 15 or 17 from the first non-empty
        ' descr1..descr4 column, or 0 when all four are empty.
        Dim TagNo As Double
        Dim PLText As String
        ' Flag80GWrite marks rows inside AmtDisallUs40 and Flag43Write rows inside AmtUs43B. The
        ' three below mark the ExciseCustomsVAT wrapper opened from OI, the DutyTaxPay wrapper and
        ' the ExciseCustomsVAT wrapper opened from PL. A headbreak uses them to choose which
        ' closing tag to write.
        Dim Flag80GWrite As Boolean
        Dim Flag43Write As Boolean
        Dim FlagSBLWrite As Boolean		'IncExcise
        Dim FlagRTPWrite As Boolean		'IncExcise
        Dim FlagRSTPWrite As Boolean	'IncExcise
        ' Extra two-space indent put in front of rows while one of the DutyTaxPay, AmtUs43B or
        ' ExciseCustomsVAT wrappers is open; reset to empty when the wrapper closes.
        Dim Tab As String = ""

        Flag80GWrite = False
        Flag43Write = False
        FlagSBLWrite = False
        FlagRTPWrite = False
        FlagRSTPWrite = False

        PLText = ""

        rsRepTable = New ADODB.Recordset
        rsRepTable.CursorLocation = CursorLocationEnum.adUseClient
        With rsRepTable
            If TempType = "BAL" Then
                ' Single quotes in GLcode are doubled so that the code fits inside the SQL string
                ' literal.
                .Open("select * from ret_taxauditnew where (d_type = 'BS_6' and code = '" & Replace(Trim(GLcode), "'", "''") & "') order by pslno", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            ElseIf TempType = "PL" Then
                .Open("select * from ret_taxauditnew where (d_type = 'PL_6' and code = '" & Replace(Trim(GLcode), "'", "''") & "') order by pslno", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            ElseIf TempType = "OI" Then
                ' For OI, rows with an empty xmlhead are left out, so every OI row produces a
                ' named tag.
                .Open("select * from ret_taxauditnew where (d_type = 'OI_6' and code = '" & Replace(Trim(GLcode), "'", "''") & "' and (xmlhead <>'')) order by pslno", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            End If
            If .RecordCount > 0 Then
                .MoveFirst()
                Do While .EOF = False
                    PLText = ""
                    TagNo = 0
                    ' Only the first non-empty description column counts: a row with descr1 and
                    ' descr3 both filled is indented 11.
                    If rsRepTable.Fields("descr1").Value & "" <> "" Then
                        TagNo = 11
                    ElseIf rsRepTable.Fields("descr2").Value & "" <> "" Then
                        TagNo = 13
                    ElseIf rsRepTable.Fields("descr3").Value & "" <> "" Then
                        TagNo = 15
                    ElseIf rsRepTable.Fields("descr4").Value & "" <> "" Then
                        TagNo = 17
                    End If

                    ' Once set here, OI14A stays True; this method never clears it.
                    If rsRepTable.Fields("xmlhead").Value & "" = "AmountOfExpDisAllwUs14A" Then OI14A = True

                    ' From year 2017 on, the OI section gets fixed zero-valued elements written
                    ' just before the NonComp40aiiiChapXVIIBAmt and ProfTaxAmtUs41 rows. For
                    ' example, GlYear "2017-18" gives Val("2017") = 2017.
                    If Val(Mid(GlYear, 1, 4)) >= 2017 And TempType = "OI" Then
                        If rsRepTable.Fields("xmlhead").Value & "" = "NonComp40aiiiChapXVIIBAmt" Then
                            W.WriteLine("<NonComp40aibChapXVIIBAmt>0</NonComp40aibChapXVIIBAmt>")
                        End If
                        If rsRepTable.Fields("xmlhead").Value & "" = "ProfTaxAmtUs41" Then
                            W.WriteLine("<DeemedProfUs33AB>0</DeemedProfUs33AB>")
                            W.WriteLine("<DeemedProfUs33ABA>0</DeemedProfUs33ABA>")
                            W.WriteLine("<DeemedProfUs33AC>0</DeemedProfUs33AC>")
                        End If
                    End If

                    ' For now PLText holds only the indented opening tag. It is completed with a
                    ' value below for leaf rows and stays a bare opening tag for group headers.
                    PLText = Space(TagNo) & "<" & Trim(rsRepTable.Fields("xmlhead").Value & "") & ">"

                    ' A row becomes a leaf element when its fig flag is false, or when its head is
                    ' one of the names listed here whatever fig holds. The checks ignore case, and
                    ' several match by prefix: any head starting with "TOT", such as TotFundSrc,
                    ' counts as a leaf.
                    If rsRepTable.Fields("fig").Value & "" = False Or (UCase(Trim(rsRepTable.Fields("xmlhead").Value & "")) = UCase("InterestExpdr")) Or (UCase(Trim(rsRepTable.Fields("xmlhead").Value & "")) = UCase("BadDebt")) Or (UCase(Trim(rsRepTable.Fields("xmlhead").Value & "")) = UCase("OpeningStock")) Or (UCase(Trim(rsRepTable.Fields("xmlhead").Value & "")) = UCase("OtherExpenses")) _
                    Or (UCase(VB.Left(Trim(rsRepTable.Fields("xmlhead").Value & ""), 22)) = UCase("OperatingRevenueTotAmt")) _
                    Or (UCase(VB.Left(Trim(rsRepTable.Fields("xmlhead").Value & ""), 16)) = UCase("BusinessReceipts")) _
                    Or (UCase(VB.Left(Trim(rsRepTable.Fields("xmlhead").Value & ""), 13)) = UCase("MiscOthIncome")) _
                    Or (UCase(VB.Left(Trim(rsRepTable.Fields("xmlhead").Value & ""), 3)) = "TOT") _
                    Or (UCase(Trim(rsRepTable.Fields("xmlhead").Value & "")) = "NETBLOCK") _
                    Or (UCase(Trim(rsRepTable.Fields("xmlhead").Value & "")) = "PBT") _
                    Or (UCase(Trim(rsRepTable.Fields("xmlhead").Value & "")) = "PBIDTA") _
                    Or (UCase(Trim(rsRepTable.Fields("xmlhead").Value & "")) = "PROFITAFTERTAX") _
                    Or (UCase(Trim(rsRepTable.Fields("xmlhead").Value & "")) = "AMTAVLAPPR") _
                    Or (UCase(Trim(rsRepTable.Fields("xmlhead").Value & "")) = UCase("ProprietorAccBalTrf")) _
                    Or (UCase(Trim(rsRepTable.Fields("xmlhead").Value & "")) = UCase("PartnerAccBalTrf")) _
                    Or (UCase(Trim(rsRepTable.Fields("xmlhead").Value & "")) = UCase("NetProfit")) _
                    Or (UCase(Trim(rsRepTable.Fields("xmlhead").Value & "")) = UCase("ClosingStock")) Then
                        ' This head takes the figure as stored text, without Val, so a non-numeric
                        ' figure is written unchanged.
                        If Trim(PLText) = "<AnyCompPaidToNonRes>" Then
                            PLText = PLText & rsRepTable.Fields("figure").Value & "" & "</" & Trim(rsRepTable.Fields("xmlhead").Value & "") & ">"
                        ElseIf TempType = "OI" Then
                            ' In OI, a zero or empty figure for these two valuation heads is
                            ' written as 2 instead of 0. Val("") is 0, so an empty figure counts.
                            If (Trim(PLText) = "<ValRawMaterial>" Or Trim(PLText) = "<ValFinishedGoods>") And Val(rsRepTable.Fields("figure").Value & "") = 0 Then
                                PLText = PLText & "2</" & Trim(rsRepTable.Fields("xmlhead").Value & "") & ">"
                            ElseIf TempType = "OI" And Trim(PLText) = "<ChngStockValMetFlg>" And Val(rsRepTable.Fields("figure").Value & "") = 0 Then
                                PLText = PLText & "N</" & Trim(rsRepTable.Fields("xmlhead").Value & "") & ">"
                            ElseIf TempType = "OI" And Trim(PLText) = "<ChngStockValMetFlg>" And Val(rsRepTable.Fields("figure").Value & "") = 1 Then
                                PLText = PLText & "Y</" & Trim(rsRepTable.Fields("xmlhead").Value & "") & ">"
                            Else
                                ' Val drops any trailing text: a figure of "1500.00" gives
                                ' <Head>1500</Head>.
                                PLText = PLText & Val(rsRepTable.Fields("figure").Value & "") & "</" & Trim(rsRepTable.Fields("xmlhead").Value & "") & ">"
                            End If
                        Else
                            PLText = PLText & Val(rsRepTable.Fields("figure").Value & "") & "</" & Trim(rsRepTable.Fields("xmlhead").Value & "") & ">"
                        End If
                    Else
                        ' Group header row: no value is written, and the matching closing tag is
                        ' saved at its level for the headbreak handling below.
                        If Trim(.Fields("descr1").Value & "") <> "" Then 'does not have main head
                            H1 = Space(11) & "</" & Trim(rsRepTable.Fields("xmlhead").Value & "") & ">"
                        ElseIf Trim(.Fields("descr2").Value & "") <> "" Then 'does not have main head
                            H2 = Space(13) & "</" & Trim(rsRepTable.Fields("xmlhead").Value & "") & ">"
                        ElseIf Trim(.Fields("descr3").Value & "") <> "" Then 'does not have main head
                            H3 = Space(15) & "</" & Trim(rsRepTable.Fields("xmlhead").Value & "") & ">"
                        ElseIf Trim(.Fields("descr4").Value & "") <> "" Then 'does not have main head
                            H4 = Space(17) & "</" & Trim(rsRepTable.Fields("xmlhead").Value & "") & ">"
                        End If
                    End If

                    'IncExcise
                    If Val(Mid(GlYear, 1, 4)) < 2013 Then
                        ' Before 2013 the balance sheet wraps the MiscExpndr row and the rows
                        ' after it in MiscAdjust, which the TotMiscAdjust row closes further down.
                        If InStr(1, PLText, "<MiscExpndr>", 1) And TempType = "BAL" Then
                            W.WriteLine("           <MiscAdjust>")
                        End If
                    End If
                    'end of IncExcise

                    'IncExcise
                    If InStr(1, PLText, "<Freight>", 1) And TempType = "PL" Then
                        ' The Freight row ends the DutyTaxPay wrapper opened after Purchases. The
                        ' closing tag is written before Freight itself, so Freight sits outside
                        ' it.
                        W.WriteLine("           </DutyTaxPay>")
                        FlagRTPWrite = False
                        Tab = ""
                    End If
                    ' The flag is set before the row is written, so the AmtDisallUs40 header and
                    ' every row up to the next headbreak at level 13 go through the trimming
                    ' branch below.
                    If InStr(1, PLText, "<AmtDisallUs40>", 1) And TempType = "OI" Then
                        Flag80GWrite = True
                    End If
                    If Flag80GWrite Then
                        If InStr(1, PLText, "<AmtDisallUs40PyNowAll>", 1) And TempType = "OI" Then
                            W.WriteLine(PLText)
                        Else
                            ' Mid from position 3 drops the first two characters, so inside
                            ' AmtDisallUs40 a level-13 row is written with 11 spaces. Only
                            ' AmtDisallUs40PyNowAll keeps its full indent.
                            W.WriteLine(Mid(PLText, 3))
                        End If
                    ElseIf InStr(1, PLText, "<MethodOfAcct>", 1) And TempType = "OI" Then
                        ' The method of accounting is not taken from this row. It is read from the
                        ' first two OI_5 rows (slno below 3) for the same GLcode.
                        Dim rsAcct As ADODB.Recordset
                        rsAcct = New Recordset
                        rsAcct.Open("select * from ret_taxauditnew where code = '" & Replace(Trim(GLcode), "'", "''") & "' and d_type = 'OI_5' and slno < 3 order by slno", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                        If rsAcct.RecordCount > 0 Then
                            rsAcct.MoveFirst()
                            ' The first OI_5 row gives the method: exactly "Cash System" becomes
                            ' CASH, and any other value, or a null, becomes MERC.
                            If Not IsDBNull(rsAcct.Fields("Figure").Value) Then
                                If rsAcct.Fields("Figure").Value = "Cash System" Then
                                    W.WriteLine("           <MethodOfAcct>" & "CASH" & "</MethodOfAcct>")
                                Else
                                    W.WriteLine("           <MethodOfAcct>" & "MERC" & "</MethodOfAcct>")
                                End If
                            Else
                                W.WriteLine("           <MethodOfAcct>" & "MERC" & "</MethodOfAcct>")
                            End If

                            ' The second OI_5 row gives the change flag: "Yes" becomes Y, and
                            ' anything else, a null, or a missing row becomes N. With no OI_5 rows
                            ' at all, MERC and N are written.
                            rsAcct.MoveNext()
                            If Not rsAcct.EOF AndAlso Not IsDBNull(rsAcct.Fields("Figure").Value) Then
                                If rsAcct.Fields("Figure").Value = "Yes" Then
                                    W.WriteLine("           <ChangeInAcctMethFlg>" & "Y" & "</ChangeInAcctMethFlg>")
                                Else
                                    W.WriteLine("           <ChangeInAcctMethFlg>" & "N" & "</ChangeInAcctMethFlg>")
                                End If
                            Else
                                W.WriteLine("           <ChangeInAcctMethFlg>" & "N" & "</ChangeInAcctMethFlg>")
                            End If
                        Else
                            W.WriteLine("           <MethodOfAcct>" & "MERC" & "</MethodOfAcct>")
                            W.WriteLine("           <ChangeInAcctMethFlg>" & "N" & "</ChangeInAcctMethFlg>")
                        End If
                        rsAcct.Close()
                        rsAcct = Nothing

                        ' This extra MoveNext, together with the one at the end of the loop, skips
                        ' the main row after MethodOfAcct, so that row is never written. The
                        ' headbreak check below then reads the skipped row.
                        rsRepTable.MoveNext()
                    ElseIf Mid(Trim(PLText), 1, Len("<OperatingRevenueAmt>")) = "<OperatingRevenueAmt>" And Val(Mid(GlYear, 1, 4)) >= 2013 Then
                        ' 21 is the length of "<OperatingRevenueAmt>". The value lies between that
                        ' tag and the position of the closing tag in the trimmed text.
                        CellPos = 21
                        ' For "<OperatingRevenueAmt>500</OperatingRevenueAmt>" EndPos is 25, so
                        ' Mid takes 25-21-1 = 3 characters from position 22, giving "500". A bare
                        ' opening tag gives EndPos 0, and nothing is written.
                        EndPos = InStr(Trim(PLText), "</OperatingRevenueAmt>", CompareMethod.Text)
                        If EndPos > CellPos Then
                            ' Zero-valued entries are dropped entirely. A nonzero one is wrapped
                            ' in its own OtherOperatingRevenueDtls block, named from descr3.
                            If Val(Mid(Trim(PLText), CellPos + 1, EndPos - CellPos - 1)) <> 0 Then
                                W.WriteLine(Tab & "<OtherOperatingRevenueDtls>")
                                ' An empty descr3 or the placeholder "__" falls back to a fixed
                                ' name. The name is XML-escaped because it is free text from the
                                ' table.
                                If Trim(rsRepTable.Fields("descr3").Value & "") <> "" And Trim(rsRepTable.Fields("descr3").Value & "") <> "__" Then
                                    W.WriteLine(Tab & "<OperatingRevenueName>" & System.Security.SecurityElement.Escape(Trim(rsRepTable.Fields("descr3").Value & "")) & "</OperatingRevenueName>")
                                Else
                                    W.WriteLine(Tab & "<OperatingRevenueName>Others</OperatingRevenueName>")
                                End If
                                W.WriteLine(Tab & PLText)
                                W.WriteLine(Tab & "</OtherOperatingRevenueDtls>")
                            End If
                        End If
                    ElseIf Mid(Trim(PLText), 1, Len("<Amount1>")) = "<Amount1>" And Val(Mid(GlYear, 1, 4)) >= 2013 Then
                        ' Same extraction as above with the 9-character "<Amount1>" tag. Amount1
                        ' rows become separate OtherIncDtls entries.
                        CellPos = 9
                        EndPos = InStr(Trim(PLText), "</Amount1>", CompareMethod.Text)
                        If EndPos > CellPos Then
                            If Val(Mid(Trim(PLText), CellPos + 1, EndPos - CellPos - 1)) <> 0 Then
                                W.WriteLine(Tab & "<OtherIncDtls>")
                                If Trim(rsRepTable.Fields("descr3").Value & "") <> "" And Trim(rsRepTable.Fields("descr3").Value & "") <> "__" Then
                                    W.WriteLine(Tab & "<NatureOfIncome>" & System.Security.SecurityElement.Escape(Trim(rsRepTable.Fields("descr3").Value & "")) & "</NatureOfIncome>")
                                Else
                                    W.WriteLine(Tab & "<NatureOfIncome>Others</NatureOfIncome>")
                                End If
                                ' Replace renames both tags: "<Amount1>250</Amount1>" is written
                                ' as "<Amount>250</Amount>".
                                W.WriteLine(Tab & Replace(PLText, "Amount1", "Amount"))
                                W.WriteLine(Tab & "</OtherIncDtls>")
                            End If
                        End If
                    ElseIf (Mid(Trim(PLText), 1, Len("<Amount2>")) = "<Amount2>" And Val(Mid(GlYear, 1, 4)) >= 2013) Then
                        CellPos = 9
                        EndPos = InStr(Trim(PLText), "</Amount2>", CompareMethod.Text)
                        If EndPos > CellPos Then
                            If Val(Mid(Trim(PLText), CellPos + 1, EndPos - CellPos - 1)) <> 0 Then
                                W.WriteLine(Tab & "<OtherExpensesDtls>")
                                ' Expense rows take their nature from descr2, not descr3, and
                                ' default to "Other Expenses".
                                If Trim(rsRepTable.Fields("descr2").Value & "") <> "" And Trim(rsRepTable.Fields("descr2").Value & "") <> "__" Then
                                    W.WriteLine(Tab & "<ExpenseNature>" & System.Security.SecurityElement.Escape(Trim(rsRepTable.Fields("descr2").Value & "")) & "</ExpenseNature>")
                                Else
                                    W.WriteLine(Tab & "<ExpenseNature>Other Expenses</ExpenseNature>")
                                End If
                                W.WriteLine(Tab & Replace(PLText, "Amount2", "Amount"))
                                W.WriteLine(Tab & "</OtherExpensesDtls>")
                            End If
                        End If
                    ElseIf (Mid(Trim(PLText), 1, Len("<Amount3>")) = "<Amount3>" And Val(Mid(GlYear, 1, 4)) >= 2013) Then
                        CellPos = 9
                        EndPos = InStr(Trim(PLText), "</Amount3>", CompareMethod.Text)
                        If EndPos > CellPos Then
                            If Val(Mid(Trim(PLText), CellPos + 1, EndPos - CellPos - 1)) <> 0 Then
                                W.WriteLine(Tab & "<BadDebtAmtDtls>")
                                ' For bad debts, descr2 is written as the PAN, and PANNOTAVBL is
                                ' used when it is empty or "__".
                                If Trim(rsRepTable.Fields("descr2").Value & "") <> "" And Trim(rsRepTable.Fields("descr2").Value & "") <> "__" Then
                                    W.WriteLine(Tab & "<PAN>" & System.Security.SecurityElement.Escape(Trim(rsRepTable.Fields("descr2").Value & "")) & "</PAN>")
                                Else
                                    W.WriteLine(Tab & "<PAN>PANNOTAVBL</PAN>")
                                End If
                                W.WriteLine(Tab & Replace(PLText, "Amount3", "Amount"))
                                W.WriteLine(Tab & "</BadDebtAmtDtls>")
                            End If
                        End If
                    ElseIf (Mid(Trim(PLText), 1, Len("<Reserve1>")) = "<Reserve1>" And Val(Mid(GlYear, 1, 4)) >= 2013) Then
                        ' 10 is the length of "<Reserve1>". The nature comes from descr4 and
                        ' defaults to "Other Reserve".
                        CellPos = 10
                        EndPos = InStr(Trim(PLText), "</Reserve1>", CompareMethod.Text)
                        If EndPos > CellPos Then
                            If Val(Mid(Trim(PLText), CellPos + 1, EndPos - CellPos - 1)) <> 0 Then
                                W.WriteLine(Tab & "<OtherResrvDtls>")
                                If Trim(rsRepTable.Fields("descr4").Value & "") <> "" And Trim(rsRepTable.Fields("descr4").Value & "") <> "__" Then
                                    W.WriteLine(Tab & "<Nature>" & System.Security.SecurityElement.Escape(Trim(rsRepTable.Fields("descr4").Value & "")) & "</Nature>")
                                Else
                                    W.WriteLine(Tab & "<Nature>Other Reserve</Nature>")
                                End If
                                W.WriteLine(Tab & Replace(PLText, "Reserve1", "Amount"))
                                W.WriteLine(Tab & "</OtherResrvDtls>")
                            End If
                        End If
                    ElseIf (Trim(PLText) <> "<OtherExpensesDtls>" And Trim(PLText) <> "<OtherOperatingRevenueDtls>" And Trim(PLText) <> "<OtherIncDtls>") Then
                        ' Bare opening tags of these three wrappers are suppressed, because each
                        ' nonzero entry above already writes its own wrapper. Their saved closing
                        ' tags are skipped at level 15 for the same reason.
                        W.WriteLine(Tab & PLText)
                    End If
                    'end of IncExcise

                    'IncExcise
                    If InStr(1, PLText, "<AmtDisallUs43BPyNowAll>", 1) And TempType = "OI" Then
                        ' Both 43B heads open an AmtUs43B wrapper after the row itself is written.
                        ' It is indented two past the row, and Tab indents the rows that follow,
                        ' until a level-13 headbreak closes it.
                        W.WriteLine(Space(TagNo) & "  <AmtUs43B>")
                        Flag43Write = True
                        Tab = "  "
                    End If

                    If InStr(1, PLText, "<AmtDisall43B>", 1) And TempType = "OI" Then
                        W.WriteLine(Space(TagNo) & "  <AmtUs43B>")
                        Flag43Write = True
                        Tab = "  "
                    End If

                    ' Opens the OI ExciseCustomsVAT wrapper. FlagSBLWrite lets the next level-13
                    ' headbreak close it ahead of the group's own closing tag.
                    If InStr(1, PLText, "<AmtExciseCustomsVATOutstanding>", 1) And TempType = "OI" Then
                        W.WriteLine(Space(TagNo) & "  <ExciseCustomsVAT>")
                        FlagSBLWrite = True
                        Tab = "  "
                    End If

                    ' Closes the ExciseCustomsVAT wrapper that the RatesTaxesPays row opened in
                    ' PL, only if it is still open.
                    If InStr(1, PLText, "<TotExciseCustomsVAT>", 1) And TempType = "PL" And FlagRSTPWrite = True Then
                        W.WriteLine("             </ExciseCustomsVAT>")
                        FlagRSTPWrite = False
                        Tab = ""
                    End If
                    'end of IncExcise

                    If InStr(1, PLText, "<TotFundSrc>", 1) And TempType = "BAL" Then
                        ' The fund-source total row ends FundSrc, and FundApply starts straight
                        ' after it in the same output.
                        W.WriteLine("       </FundSrc>")
                        W.WriteLine("       <FundApply>")
                    End If
                    ' After the fund-application total, NoBooksOfAccBS is opened and the next main
                    ' row is skipped by this extra MoveNext.
                    If InStr(1, PLText, "<TotFundApply>", 1) And TempType = "BAL" Then
                        W.WriteLine("       </FundApply>")
                        W.WriteLine("       <NoBooksOfAccBS>")
                        rsRepTable.MoveNext()
                    End If
                    'IncExcise
                    If InStr(1, PLText, "<TotMiscAdjust>", 1) And TempType = "BAL" And Val(Mid(GlYear, 1, 4)) < 2013 Then
                        ' Closes the MiscAdjust wrapper opened at MiscExpndr, on the same pre-2013
                        ' condition, so the two tags stay paired.
                        W.WriteLine("           </MiscAdjust>")
                    End If

                    If InStr(1, PLText, "<TotCreditsToPL>", 1) And TempType = "PL" Then
                        ' After the credits total, the debit side begins: both DebitsToPL and
                        ' DebitPlAcnt are opened here.
                        W.WriteLine("       </CreditsToPL>")
                        W.WriteLine("       <DebitsToPL>")
                        W.WriteLine("       <DebitPlAcnt>")
                    End If
                    If InStr(1, PLText, "<Purchases>", 1) And TempType = "PL" Then
                        ' DutyTaxPay opens after the Purchases row is written and stays open until
                        ' the Freight row.
                        W.WriteLine("           <DutyTaxPay>")
                        FlagRTPWrite = True
                        Tab = "  "
                    End If
                    If InStr(1, PLText, "<RatesTaxesPays>", 1) And TempType = "PL" Then
                        ' Written with 13 spaces, two deeper than DutyTaxPay, which is normally
                        ' still open here. The TotExciseCustomsVAT row closes it.
                        W.WriteLine("             <ExciseCustomsVAT>")
                        FlagRSTPWrite = True
                        Tab = "  "
                    End If

                    If InStr(1, PLText, "<PBT>", 1) And TempType = "PL" Then
                        ' PBT ends the debit account block and starts TaxProvAppr.
                        W.WriteLine("       </DebitPlAcnt>")
                        W.WriteLine("       <TaxProvAppr>")
                    End If
                    If InStr(1, PLText, "<PartnerAccBalTrf>", 1) And TempType = "PL" Then
                        ' PartnerAccBalTrf closes TaxProvAppr and DebitsToPL, opens
                        ' NoBooksOfAccPL, and skips the next main row. NetProfit later closes
                        ' NoBooksOfAccPL.
                        W.WriteLine("       </TaxProvAppr>")
                        W.WriteLine("       </DebitsToPL>")
                        W.WriteLine("       <NoBooksOfAccPL>")
                        rsRepTable.MoveNext()
                    End If
                    If InStr(1, PLText, "<NetProfit>", 1) And TempType = "PL" Then
                        W.WriteLine("       </NoBooksOfAccPL>")
                    End If
                    'end of IncExcise
                    'From 2019

                    If InStr(1, PLText, "<SecuritiesPaidAmt>", 1) And TempType = "OI" And Val(Mid(GlYear, 1, 4)) >= 2019 Then
                        ' From 2019, a zero MrktLossOthExpLossICDS element is written right after
                        ' SecuritiesPaidAmt.
                        W.WriteLine("<MrktLossOthExpLossICDS>0</MrktLossOthExpLossICDS>")
                    End If

                    ' headbreak marks the last row of a group. The row's own level picks which
                    ' saved closing tag to write: level 13 closes H1, 15 closes H2 and 17 closes
                    ' H3.
                    If .Fields("headbreak").Value & "" = True Then
                        If TagNo = 13 Then
                            ' At level 13 an open special wrapper is closed first, checked in this
                            ' order: AmtDisallUs40 (instead of H1), then AmtUs43B or the OI
                            ' ExciseCustomsVAT (each followed by H1).
                            If Flag80GWrite Then
                                Flag80GWrite = False
                                W.WriteLine("           </AmtDisallUs40>")
                            ElseIf Flag43Write Then
                                Flag43Write = False
                                W.WriteLine(Space(TagNo) & "  </AmtUs43B>")
                                W.WriteLine(H1)
                                Tab = ""
                            ElseIf FlagSBLWrite Then
                                FlagSBLWrite = False
                                W.WriteLine(Space(TagNo) & "  </ExciseCustomsVAT>")
                                W.WriteLine(H1)
                                Tab = ""
                            ElseIf FlagRTPWrite = True Or FlagRSTPWrite = True Then
                                ' While DutyTaxPay or the PL ExciseCustomsVAT is open, H1 gets two
                                ' extra spaces, and neither wrapper is closed here.
                                W.WriteLine("  " & H1)
                            Else

                                ' From 2013, a group ending on the BadDebt row closes BadDebtDtls
                                ' instead of the saved H1 tag.
                                If Val(Mid(GlYear, 1, 4)) >= 2013 And Mid(Trim(PLText), 1, Len("<BadDebt>")) = "<BadDebt>" Then
                                    W.WriteLine("             </BadDebtDtls>")
                                Else
                                    W.WriteLine(H1)
                                End If

                            End If
                        ElseIf TagNo = 15 Then
                            If Trim(H2) <> "</OtherIncDtls>" And Trim(H2) <> "</OtherOperatingRevenueDtls>" Then
                                W.WriteLine(H2)
                                ' From 2013, the group closed by NoOfEmployeesEmployed is followed
                                ' by closing AmtDisallUs36.
                                If Trim(H2) = "</NoOfEmployeesEmployed>" And Val(Mid(GlYear, 1, 4)) >= 2013 Then
                                    W.WriteLine("           </AmtDisallUs36>")
                                End If
                            End If

                        ElseIf TagNo = 17 Then
                            ' From 2013, the TotalSundryCreditors row closes SundryCreditorDtls in
                            ' place of H3, and NotForPurposeOFBusOrProf closes H3 and then
                            ' LoanAdv.
                            If Val(Mid(GlYear, 1, 4)) >= 2013 And Mid(Trim(PLText), 1, Len("<TotalSundryCreditors>")) = "<TotalSundryCreditors>" Then
                                W.WriteLine("                 </SundryCreditorDtls>")
                            ElseIf Val(Mid(GlYear, 1, 4)) >= 2013 And Mid(Trim(PLText), 1, Len("<NotForPurposeOFBusOrProf>")) = "<NotForPurposeOFBusOrProf>" Then
                                W.WriteLine(H3)
                                W.WriteLine("             </LoanAdv>")
                            Else
                                W.WriteLine(H3)
                            End If
                        Else
                            ' For rows at level 11 or 0, only the 2013+ ClosingStock and
                            ' OpeningStock rows write a closing tag. Other headbreaks at these
                            ' levels write nothing.
                            If Val(Mid(GlYear, 1, 4)) >= 2013 And Mid(Trim(PLText), 1, Len("<ClosingStock>")) = "<ClosingStock>" Then
                                W.WriteLine("</ClosingStockDtls>")
                            ElseIf Val(Mid(GlYear, 1, 4)) >= 2013 And Mid(Trim(PLText), 1, Len("<OpeningStock>")) = "<OpeningStock>" Then
                                W.WriteLine("</OpeningStockDtls>")
                            End If
                        End If
                    End If
                    ' Some branches above have already moved forward one row, so in those
                    ' iterations two rows are consumed.
                    .MoveNext()
                Loop
            End If
            .Close()
        End With
        ' Closing the writer flushes the buffered text and releases the appended file.
        W.Close()
    End Sub
End Class
