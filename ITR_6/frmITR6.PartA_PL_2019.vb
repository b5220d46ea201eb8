' Appends XML fragments to the file at ClientPath & "_Dup", built row by row from ret_taxauditnew
' for the current Glcode, with TempType selecting one of three row sets (d_type BS_5, PL_6 or
' OI_5). Each row with an xmlhead becomes a tag indented by which descr column is filled: value
' rows carry their figure and closing tag, while other rows open a group whose closing tag is
' stored and emitted when a later headbreak row one level deeper arrives. Specific tag names and
' slno values insert extra wrapper and summary elements, and the leading four-digit year of GlYear
' switches between layout variants. Rows are read in pslno order because the nesting of the output
' follows that order. The file is opened in append mode, so successive calls add their sections
' after whatever the file already holds, in call order.
Partial Public Class frmITR6
    Inherits System.Windows.Forms.Form

    Sub F_BSXML_2019(ByVal TempType As String)
        ' span holds the length of an opening tag and mid2 the position of its closing tag in the
        ' trimmed line; together they cut out the figure written between the two tags.
        Dim span, mid2 As Integer
        ' FileMode.Append creates the file if it does not exist and positions writes at its end,
        ' so earlier content is kept.
        Dim FSDup As New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        Dim BalancePayable As Boolean = False
        Dim BalancePayables As Boolean = False
        ' Set when an AmtUs43B wrapper is opened for OI rows; the next headbreak row at
        ' indentation 13 sees it, writes the wrapper's closing tag and clears it.
        Dim Bad43BPayable As Boolean = False
        Dim STDup As New System.IO.StreamWriter(FSDup)
        Try
        ' head1 to head4 keep the closing tag of the most recent group header at each indentation
        ' level until a headbreak row writes it. mid1 is an extra two-space prefix applied to rows
        ' while an AmtUs43B or ExciseCustomsVAT wrapper is open.
        Dim head1, head2, head3, head4, mid1 As String
        head1 = ""
        head2 = ""
        head3 = ""
        head4 = ""
        mid1 = ""
        ' tmp1 is the indentation width (0, 11, 13, 15 or 17) of the current row; at a headbreak
        ' it also selects which stored closing tag is written.
        Dim tmp1 As Double
        Dim tmp As String
        Dim k As Boolean
        Dim j As Boolean
        Dim m As Boolean
        ' True from the moment the slno 241 row writes an unindented ExciseCustomsVAT opening tag
        ' until a headbreak row whose line contains TotExciseCustomsVAT writes the matching close.
        Dim ExciseCustomsVATOpen As Boolean
        ' True while the OI wrapper ExciseCustomsVAT opened after an
        ' AmtExciseCustomsVATOutstanding row is open; cleared when a headbreak row at indentation
        ' 13 closes it.
        Dim AmtExciseCustomsVATOutstanding As Boolean = False
        tmp = ""
        Dim rsEFile As New ADODB.Recordset
        ' A client-side cursor gives RecordCount its real row count, which the check below relies
        ' on before iterating.
        rsEFile.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If TempType = "BAL" Then
            ' Single quotes in Glcode are doubled so the value stays one SQL string literal; pslno
            ' order is the order in which tags are emitted.
            rsEFile.Open("select * from ret_taxauditnew where (d_type = 'BS_5' and code = '" & Replace(Trim(Glcode), "'", "''") & "') order by pslno", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        ElseIf TempType = "PL" Then
            rsEFile.Open("select * from ret_taxauditnew where (d_type = 'PL_6' and code = '" & Replace(Trim(Glcode), "'", "''") & "') order by pslno", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        ElseIf TempType = "OI" Then
            ' For OI rows the query itself drops rows without an xmlhead.
            rsEFile.Open("select * from ret_taxauditnew where (d_type = 'OI_5' and code = '" & Replace(Trim(Glcode), "'", "''") & "' and (xmlhead <>'')) order by pslno", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        End If

        k = False
        j = False
        m = False
        ExciseCustomsVATOpen = False
        Dim taxauditExciseCustomsVATfiller As Boolean = False
        ' With no matching rows nothing is written, but the file is still opened in append mode
        ' and closed.
        If rsEFile.RecordCount > 0 Then
            rsEFile.MoveFirst()

            While Not rsEFile.EOF
                ' Rows with a blank xmlhead produce no output and only reach the MoveNext at the
                ' end of the loop.
                If Trim(rsEFile.Fields("xmlhead").Value & "") = "" Then

                Else
                    ' k, j and m record which of these three section markers appeared last; a
                    ' marker row sets one of them and clears the other two.
                    If Trim(rsEFile.Fields("xmlhead").Value & "") = "ManufacturingAccount" Then
                        k = True
                        j = False
                        m = False
                    ElseIf Trim(rsEFile.Fields("xmlhead").Value & "") = "TradingAccount" Then
                        k = False
                        j = True
                        m = False
                    ElseIf Trim(rsEFile.Fields("xmlhead").Value & "") = "GrossProfitFrmBusProf" Then
                        k = False
                        j = False
                        m = True
                    End If
                    ' Rows with these slno values write an unindented wrapper tag before the row's
                    ' own tag.
                    Select Case Val(rsEFile.Fields("slno").Value & "")
                        Case 190
                            STDup.WriteLine("<DutyTaxPay>")
                        Case 8028
                            STDup.WriteLine("</DutyTaxPay>")
                        Case 241
                            STDup.WriteLine("<ExciseCustomsVAT>")
                            ExciseCustomsVATOpen = True
                    End Select

                    tmp = ""
                    tmp1 = 0
                    ' The first non-empty descr column decides the indentation: for example descr1
                    ' empty and descr2 filled gives tmp1 = 13, and all four empty gives 0.
                    If rsEFile.Fields("descr1").Value & "" <> "" Then
                        tmp1 = 11
                    ElseIf rsEFile.Fields("descr2").Value & "" <> "" Then
                        tmp1 = 13
                    ElseIf rsEFile.Fields("descr3").Value & "" <> "" Then
                        tmp1 = 15
                    ElseIf rsEFile.Fields("descr4").Value & "" <> "" Then
                        tmp1 = 17
                    End If
                    ' For example xmlhead "NetProfit" with only descr2 filled yields 13 spaces
                    ' followed by "<NetProfit>".
                    tmp = Space(tmp1) & "<" & Trim(rsEFile.Fields("xmlhead").Value & "") & ">"
                    ' This row is never written as its own tag: a zero figure drops it, otherwise
                    ' ready-made lines stored in efile rows of type BD1 are copied verbatim in
                    ' numeric txt1 order, and tmp is cleared afterwards.
                    If Trim(tmp) = "<OthersWherePANNotAvlble>" Then
                        Dim rs9 As New ADODB.Recordset
                        rs9.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                        If Val(rsEFile.Fields("figure").Value & "") = 0 Then
                            tmp = ""
                        Else

                            rs9.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BD1' order  by val(txt1)", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                            If rs9.RecordCount > 0 Then
                                rs9.MoveFirst()
                                While Not rs9.EOF
                                    STDup.WriteLine(rs9.Fields("txtmem").Value)
                                    rs9.MoveNext()
                                End While
                            End If
                            rs9.Close()
                            tmp = ""
                        End If
                    End If
                    ' Chooses between a value row and a group header. A row is a value row when
                    ' its fig field is false or its xmlhead is one of the listed names or starts
                    ' with BusinessReceipts, MiscOthIncome or TOT (case-insensitive). Value rows
                    ' get figure and closing tag appended; for example descr1 with TotFundSrc and
                    ' figure "1500.50" becomes 11 spaces, then "<TotFundSrc>1500.5</TotFundSrc>",
                    ' because Val drops the trailing zero, and non-numeric text becomes 0.
                    If rsEFile.Fields("fig").Value & "" = False Or UCase(Trim(rsEFile.Fields("xmlhead").Value & "")) = UCase("OperatingRevenueTotal") Or UCase(Trim(rsEFile.Fields("xmlhead").Value & "")) = UCase("GrossProfitTrnsfFrmTrdAcc") Or UCase(Trim(rsEFile.Fields("xmlhead").Value & "")) = UCase("GrossProfitFrmBusProf") Or UCase(Trim(rsEFile.Fields("xmlhead").Value & "")) = UCase("GoodsCostPrdcdFrmMA") Or UCase(Trim(rsEFile.Fields("xmlhead").Value & "")) = UCase("TardingAccTotCred") Or UCase(Trim(rsEFile.Fields("xmlhead").Value & "")) = UCase("SalesGrossReceiptsTotal") Or UCase(Trim(rsEFile.Fields("xmlhead").Value & "")) = UCase("CostOfGoodsPrdcd") Or UCase(Trim(rsEFile.Fields("xmlhead").Value & "")) = UCase("ClsngStckTotal") Or UCase(Trim(rsEFile.Fields("xmlhead").Value & "")) = UCase("DirectExpenses") Or UCase(Trim(rsEFile.Fields("xmlhead").Value & "")) = UCase("OpngInvntryTotal") Or UCase(Trim(rsEFile.Fields("xmlhead").Value & "")) = UCase("InterestExpdr") Or UCase(Trim(rsEFile.Fields("xmlhead").Value & "")) = UCase("BadDebt") Or UCase(Trim(rsEFile.Fields("xmlhead").Value & "")) = UCase("OtherExpenses") Or UCase(Strings.Left(Trim(rsEFile.Fields("xmlhead").Value & ""), 16)) = UCase("BusinessReceipts") Or UCase(Strings.Left(Trim(rsEFile.Fields("xmlhead").Value & ""), 13)) = UCase("MiscOthIncome") Or UCase(Strings.Left(Trim(rsEFile.Fields("xmlhead").Value & ""), 3)) = "TOT" Or UCase(Trim(rsEFile.Fields("xmlhead").Value & "")) = "NETBLOCK" Or UCase(Trim(rsEFile.Fields("xmlhead").Value & "")) = "PBT" Or UCase(Trim(rsEFile.Fields("xmlhead").Value & "")) = "PBIDTA" Or UCase(Trim(rsEFile.Fields("xmlhead").Value & "")) = "PROFITAFTERTAX" Or UCase(Trim(rsEFile.Fields("xmlhead").Value & "")) = "AMTAVLAPPR" Or UCase(Trim(rsEFile.Fields("xmlhead").Value & "")) = UCase("ProprietorAccBalTrf") Or UCase(Trim(rsEFile.Fields("xmlhead").Value & "")) = UCase("PartnerAccBalTrf") Or UCase(Trim(rsEFile.Fields("xmlhead").Value & "")) = UCase("NetProfit") Then
                        ' AnyCompPaidToNonRes keeps the figure text unchanged instead of passing
                        ' it through Val.
                        If Trim(tmp) = "<AnyCompPaidToNonRes>" Then
                            tmp = tmp & rsEFile.Fields("figure").Value & "" & "</" & Trim(rsEFile.Fields("xmlhead").Value & "") & ">"
                        ElseIf tmp <> "" Then
                            tmp = tmp & Val(rsEFile.Fields("figure").Value & "") & "</" & Trim(rsEFile.Fields("xmlhead").Value & "") & ">"
                        End If
                    ElseIf Trim(rsEFile.Fields("descr1").Value & "") <> "" And Trim(rsEFile.Fields("xmlhead").Value & "") <> "" Then
                        head1 = "           " & "</" & Trim(rsEFile.Fields("xmlhead").Value & "") & ">"
                    ElseIf Trim(rsEFile.Fields("descr2").Value & "") <> "" Then
                        head2 = "             " & "</" & Trim(rsEFile.Fields("xmlhead").Value & "") & ">"
                    ElseIf Trim(rsEFile.Fields("descr3").Value & "") <> "" Then
                        head3 = "               " & "</" & Trim(rsEFile.Fields("xmlhead").Value & "") & ">"
                    ElseIf Trim(rsEFile.Fields("descr4").Value & "") <> "" Then
                        head4 = "                 " & "</" & Trim(rsEFile.Fields("xmlhead").Value & "") & ">"
                    End If

                    ' changes for ticket no 1107
                    If Val(Mid(GlYear, 1, 4)) < 2013 Then
                        ' InStr returns the tag's position or 0, and True is -1 as an integer, so
                        ' the bitwise And keeps the position only when TempType also matches: 12
                        ' And -1 is 12, while anything And False is 0.
                        If (InStr(1, tmp, "<MiscExpndr>", vbTextCompare) And TempType = "BAL") <> 0 Then
                            STDup.WriteLine("           <MiscAdjust>")
                        End If
                    End If

                    If BalancePayable = True Then
                        If (InStr(1, tmp, "<AmtDisallUs40PyNowAll>", vbTextCompare) And TempType = "OI") <> 0 Then
                            STDup.WriteLine(tmp)
                        Else
                            STDup.WriteLine(Mid(tmp, 3))
                        End If
                    Else
                        'method of accounting
                        If (InStr(1, tmp, "<MethodOfAcct>", vbTextCompare) And TempType = "OI") <> 0 Then
                            Dim rsTMP2 As ADODB.Recordset
                            rsTMP2 = New ADODB.Recordset
                            rsTMP2.Open("select * from ret_taxauditnew where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'OI_5' and slno < 3 order by slno", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                            If rsTMP2.RecordCount > 0 Then
                                rsTMP2.MoveFirst()
                                If Not IsDBNull(rsTMP2.Fields("Figure").Value) Then
                                    If rsTMP2.Fields("Figure").Value = "Cash System" Then
                                        STDup.WriteLine("           <MethodOfAcct>CASH</MethodOfAcct>")
                                    Else
                                        STDup.WriteLine("           <MethodOfAcct>MERC</MethodOfAcct>")
                                    End If
                                Else
                                    STDup.WriteLine("           <MethodOfAcct>MERC</MethodOfAcct>")
                                End If
                                rsTMP2.MoveNext()
                                If Not rsTMP2.EOF AndAlso Not IsDBNull(rsTMP2.Fields("Figure").Value) Then
                                    If rsTMP2.Fields("Figure").Value = "Yes" Then
                                        STDup.WriteLine("           <ChangeInAcctMethFlg>Y</ChangeInAcctMethFlg>")
                                    Else
                                        STDup.WriteLine("           <ChangeInAcctMethFlg>N</ChangeInAcctMethFlg>")
                                    End If
                                Else
                                    STDup.WriteLine("           <ChangeInAcctMethFlg>N</ChangeInAcctMethFlg>")
                                End If
                            Else
                                STDup.WriteLine("           <MethodOfAcct>MERC</MethodOfAcct>")
                                STDup.WriteLine("           <ChangeInAcctMethFlg>N</ChangeInAcctMethFlg>")
                            End If
                            rsTMP2.Close()
                            rsTMP2 = Nothing
                            ' Together with the MoveNext at the end of the loop, this advance
                            ' passes over the row that follows the MethodOfAcct row, so no tag of
                            ' its own is written for it.
                            rsEFile.MoveNext()

                        ElseIf Mid(Trim(tmp), 1, Len("<OperatingRevenueAmt>")) = "<OperatingRevenueAmt>" And Val(Mid(GlYear, 1, 4)) >= 2013 Then
                            'Income from operations
                            span = 21
                            mid2 = InStr(Trim(tmp), "</OperatingRevenueAmt>", vbTextCompare)
                            If mid2 > span Then
                                If Val(Mid(Trim(tmp), span + 1, mid2 - span - 1)) <> 0 Then
                                    STDup.WriteLine(mid1 & "<OtherOperatingRevenueDtls>")
                                    If Trim(rsEFile.Fields("descr3").Value & "") <> "" And Trim(rsEFile.Fields("descr3").Value & "") <> "__" Then
                                        STDup.WriteLine(mid1 & "<OperatingRevenueName>" & System.Security.SecurityElement.Escape(Trim(rsEFile.Fields("descr3").Value & "")) & "</OperatingRevenueName>")
                                    Else
                                        STDup.WriteLine(mid1 & "<OperatingRevenueName>" & "Others" & "</OperatingRevenueName>")
                                    End If
                                    STDup.WriteLine(mid1 & tmp)
                                    STDup.WriteLine(mid1 & "</OtherOperatingRevenueDtls>")
                                End If

                            End If

                        ElseIf Mid(Trim(tmp), 1, Len("<OtherIncDtlsAmt>")) = "<OtherIncDtlsAmt>" Then
                            span = Len("<OtherIncDtlsAmt>")
                            mid2 = InStr(Trim(tmp), "</OtherIncDtlsAmt>", vbTextCompare)
                            If mid2 > span Then
                                If Val(Mid(Trim(tmp), span + 1, mid2 - span - 1)) <> 0 Then
                                    STDup.WriteLine(mid1 & "<OtherIncDtls>")
                                    STDup.WriteLine(mid1 & "<NatureOfIncome>" & "Others" & "</NatureOfIncome>")
                                    STDup.WriteLine(mid1 & Replace(tmp, "OtherIncDtlsAmt", "Amount"))
                                    STDup.WriteLine(mid1 & "</OtherIncDtls>")
                                End If
                            Else
                                tmp = ""
                            End If
                        ElseIf Mid(Trim(tmp), 1, Len("<Amount1>")) = "<Amount1>" And Val(Mid(GlYear, 1, 4)) >= 2013 Then
                            'added for AY2013
                            span = 9
                            mid2 = InStr(Trim(tmp), "</Amount1>", vbTextCompare)
                            If mid2 > span Then
                                If Val(Mid(Trim(tmp), span + 1, mid2 - span - 1)) <> 0 Then
                                    STDup.WriteLine(mid1 & "<OtherIncDtls>")
                                    If Trim(rsEFile.Fields("descr3").Value & "") <> "" And Trim(rsEFile.Fields("descr3").Value & "") <> "__" Then
                                        STDup.WriteLine(mid1 & "<NatureOfIncome>" & System.Security.SecurityElement.Escape(Trim(rsEFile.Fields("descr3").Value & "")) & "</NatureOfIncome>")
                                    Else
                                        STDup.WriteLine(mid1 & "<NatureOfIncome>" & "Others" & "</NatureOfIncome>")
                                    End If
                                    STDup.WriteLine(mid1 & Replace(tmp, "Amount1", "Amount"))
                                    STDup.WriteLine(mid1 & "</OtherIncDtls>")
                                End If
                            End If
                        ElseIf Mid(Trim(tmp), 1, Len("<Amount2>")) = "<Amount2>" And Val(Mid(GlYear, 1, 4)) >= 2013 Then
                            'added for AY2013
                            span = 9
                            mid2 = InStr(Trim(tmp), "</Amount2>", vbTextCompare)
                            If mid2 > span Then
                                If Val(Mid(Trim(tmp), span + 1, mid2 - span - 1)) <> 0 Then
                                    STDup.WriteLine(mid1 & "<OtherExpensesDtls>")
                                    If Trim(rsEFile.Fields("descr2").Value & "") <> "" And Trim(rsEFile.Fields("descr2").Value & "") <> "__" Then
                                        STDup.WriteLine(mid1 & "<ExpenseNature>" & System.Security.SecurityElement.Escape(Trim(rsEFile.Fields("descr2").Value & "")) & "</ExpenseNature>")
                                    Else
                                        STDup.WriteLine(mid1 & "<ExpenseNature>" & "Other Expenses" & "</ExpenseNature>")
                                    End If
                                    STDup.WriteLine(mid1 & Replace(tmp, "Amount2", "Amount"))
                                    STDup.WriteLine(mid1 & "</OtherExpensesDtls>")
                                End If
                            End If
                        ElseIf Mid(Trim(tmp), 1, Len("<Amount3>")) = "<Amount3>" And Val(Mid(GlYear, 1, 4)) >= 2013 Then
                            'added for AY2013
                            span = 9
                            mid2 = InStr(Trim(tmp), "</Amount3>", vbTextCompare)
                            If mid2 > span Then
                                If Val(Mid(Trim(tmp), span + 1, mid2 - span - 1)) <> 0 Then
                                    STDup.WriteLine(mid1 & "<BadDebtAmtDtls>")
                                    If Trim(rsEFile.Fields("descr2").Value & "") <> "" And Trim(rsEFile.Fields("descr2").Value & "") <> "__" Then
                                        STDup.WriteLine(mid1 & "<PAN>" & Trim(rsEFile.Fields("descr2").Value & "") & "</PAN>")
                                    Else
                                        STDup.WriteLine(mid1 & "<PAN>" & "PANNOTAVBL" & "</PAN>")
                                    End If
                                    STDup.WriteLine(mid1 & Replace(tmp, "Amount3", "Amount"))
                                    STDup.WriteLine(mid1 & "</BadDebtAmtDtls>")
                                End If
                            End If
                        ElseIf Trim(tmp) <> "<OtherExpensesDtls>" And Trim(tmp) <> "<OtherOperatingRevenueDtls>" And Trim(tmp) <> "<OtherIncDtls>" Then
                            STDup.WriteLine(mid1 & tmp)
                        End If

                    End If

                    ' After the 43B row is written, an AmtUs43B wrapper opens two spaces deeper
                    ' and mid1 indents the following rows by two more spaces until the headbreak
                    ' at indentation 13 closes the wrapper and clears mid1.
                    If (InStr(1, tmp, "<AmtDisallUs43BPyNowAll>", vbTextCompare) And TempType = "OI") <> 0 Then
                        STDup.WriteLine(Space(tmp1) & "  " & "<AmtUs43B>")
                        Bad43BPayable = True
                        mid1 = "  "

                    End If

                    If (InStr(1, tmp, "<AmtDisall43B>", vbTextCompare) And TempType = "OI") <> 0 Then
                        STDup.WriteLine(Space(tmp1) & "  " & "<AmtUs43B>")
                        Bad43BPayable = True
                        mid1 = "  "
                    End If
                    ' Same pattern as the 43B wrapper: an ExciseCustomsVAT wrapper opens after
                    ' this OI row, and the headbreak at indentation 13 closes it.
                    If (InStr(1, tmp, "<AmtExciseCustomsVATOutstanding>", vbTextCompare) And TempType = "OI") <> 0 Then
                        STDup.WriteLine(Space(tmp1) & "  " & "<ExciseCustomsVAT>")
                        AmtExciseCustomsVATOutstanding = True
                        mid1 = "  "
                    End If
                    If (InStr(1, tmp, "<TotExciseCustomsVAT>", vbTextCompare) And TempType = "PL" And taxauditExciseCustomsVATfiller = True) <> 0 Then
                        STDup.WriteLine("             " & "</ExciseCustomsVAT>")
                        taxauditExciseCustomsVATfiller = False
                        mid1 = ""
                    End If
                    ' BAL sections switch here: after the TotFundSrc line, FundSrc closes and
                    ' FundApply opens.
                    If (InStr(1, tmp, "<TotFundSrc>", vbTextCompare) And TempType = "BAL") <> 0 Then
                        STDup.WriteLine("       " & "</FundSrc>")

                        STDup.WriteLine("       " & "<FundApply>")


                    End If
                    ' After TotFundApply, FundApply closes and NoBooksOfAccBS opens; the extra
                    ' advance means the row that follows produces no tag of its own.
                    If (InStr(1, tmp, "<TotFundApply>", vbTextCompare) And TempType = "BAL") <> 0 Then
                        STDup.WriteLine("       " & "</FundApply>")
                        STDup.WriteLine("       " & "<NoBooksOfAccBS>")

                        rsEFile.MoveNext()
                    End If
                    ' changes for ticket no 1107
                    If (InStr(1, tmp, "<TotMiscAdjust>", vbTextCompare) And TempType = "BAL") And Val(Mid(GlYear, 1, 4)) < 2013 Then
                        STDup.WriteLine("           " & "</MiscAdjust>")
                    End If
                    ' PL layout is driven by these markers in sequence: TotCreditsToPL closes
                    ' CreditsToPL and opens DebitsToPL and DebitPlAcnt, a closed PBT value closes
                    ' DebitPlAcnt and opens TaxProvAppr, and AmtAvlAppr and TotAppropriations open
                    ' and close Appropriations around the rows between them.
                    If (InStr(1, tmp, "<TotCreditsToPL>", vbTextCompare) And TempType = "PL") <> 0 Then
                        STDup.WriteLine("       " & "</CreditsToPL>")
                        STDup.WriteLine("       " & "<DebitsToPL>")

                        STDup.WriteLine("       " & "<DebitPlAcnt>")


                    End If
                    If (InStr(1, tmp, "</PBT>", vbTextCompare) And TempType = "PL") <> 0 Then
                        STDup.WriteLine("       " & "</DebitPlAcnt>")
                        STDup.WriteLine("       " & "<TaxProvAppr>")


                    End If
                    If (InStr(1, tmp, "<AmtAvlAppr>", vbTextCompare) And TempType = "PL") <> 0 Then
                        STDup.WriteLine("       " & "<Appropriations>")
                    End If
                    If (InStr(1, tmp, "<TotAppropriations>", vbTextCompare) And TempType = "PL") <> 0 Then

                        STDup.WriteLine("       " & "</Appropriations>")
                    End If
                    ' PartnerAccBalTrf ends the debit side: it closes TaxProvAppr and DebitsToPL,
                    ' writes three zero-valued summary elements and opens NoBooksOfAccPL; the
                    ' extra advance passes over the next row.
                    If (InStr(1, tmp, "<PartnerAccBalTrf>", vbTextCompare) And TempType = "PL") <> 0 Then
                        STDup.WriteLine("       " & "</TaxProvAppr>")
                        STDup.WriteLine("       " & "</DebitsToPL>")

                        STDup.WriteLine("<TotalNumOfMonths>0</TotalNumOfMonths>")

                        STDup.WriteLine("<TotalPrsumptvIncUs44EGoods>0</TotalPrsumptvIncUs44EGoods>")

                        STDup.WriteLine("<TotalPrsumptvIncUs44E>0</TotalPrsumptvIncUs44E>")

                        STDup.WriteLine("       " & "<NoBooksOfAccPL>")
                        rsEFile.MoveNext()
                    End If
                    ' NoBooksOfAccPL is closed at NetProfit only when the year is below 2017 or at
                    ' least 2019; for example GlYear "2019-20" gives Val("2019") = 2019 and closes
                    ' it, while 2017 and 2018 leave it open.
                    If (InStr(1, tmp, "<NetProfit>", vbTextCompare) And TempType = "PL") <> 0 And (Val(Mid(GlYear, 1, 4)) < 2017 Or Val(Mid(GlYear, 1, 4)) >= 2019) Then
                        'changes done for schema validation
                        STDup.WriteLine("       " & "</NoBooksOfAccPL>")
                    End If
                    ' A headbreak row closes the group one level above its own indentation: at 13
                    ' it writes head1, at 15 head2 and at 17 head3. Rows at indentation 0 or 11
                    ' close nothing, and head4 is never written.
                    If rsEFile.Fields("headbreak").Value & "" = True Then

                        ' Open wrappers take priority here: the 43B or excise wrapper is closed
                        ' first and then head1, and mid1 is reset. From 2013 a BadDebt row writes
                        ' a BadDebtDtls closing instead of head1.
                        If tmp1 = 13 Then
                            If BalancePayable = True Then
                                BalancePayable = False
                                STDup.WriteLine("           " & "</AmtDisallUs40>")
                            ElseIf Bad43BPayable = True Then
                                Bad43BPayable = False
                                STDup.WriteLine(Space(tmp1) & "  " & "</AmtUs43B>")
                                STDup.WriteLine(head1)
                                mid1 = ""
                            ElseIf AmtExciseCustomsVATOutstanding = True Then
                                AmtExciseCustomsVATOutstanding = False
                                STDup.WriteLine(Space(tmp1) & "  " & "</ExciseCustomsVAT>")
                                STDup.WriteLine(head1)
                                mid1 = ""
                            ElseIf BalancePayables = True Or taxauditExciseCustomsVATfiller = True Then
                                STDup.WriteLine("  " & head1)
                            ElseIf Val(Mid(GlYear, 1, 4)) >= 2013 And Mid(Trim(tmp), 1, Len("<BadDebt>")) = "<BadDebt>" Then
                                STDup.WriteLine("             " & "</BadDebtDtls>")
                            Else
                                ' The unindented ExciseCustomsVAT opened by the slno 241 row is
                                ' closed just before head1, and only once.
                                If (InStr(tmp, "TotExciseCustomsVAT", vbTextCompare) > 0 And ExciseCustomsVATOpen = True) Then
                                    STDup.WriteLine("</ExciseCustomsVAT>")
                                    ExciseCustomsVATOpen = False
                                End If
                                STDup.WriteLine(head1)
                            End If
                        ElseIf tmp1 = 15 Then
                            ' From 2013, closing NoOfEmployeesEmployed also closes its enclosing
                            ' AmtDisallUs36 group.
                            If Trim(head2) <> "</OtherIncDtls>" And Trim(head2) <> "</OtherOperatingRevenueDtls>" Then
                                STDup.WriteLine(head2)
                                If Trim(head2) = "</NoOfEmployeesEmployed>" And Val(Mid(GlYear, 1, 4)) >= 2013 Then
                                    STDup.WriteLine("           " & "</AmtDisallUs36>")

                                End If
                            End If
                        ElseIf tmp1 = 17 Then
                            ' From 2013, TotalSundryCreditors closes SundryCreditorDtls in place
                            ' of head3, and NotForPurposeOFBusOrProf writes head3 and then also
                            ' closes LoanAdv.
                            If Val(Mid(GlYear, 1, 4)) >= 2013 And Mid(Trim(tmp), 1, Len("<TotalSundryCreditors>")) = "<TotalSundryCreditors>" Then
                                STDup.WriteLine("                 " & "</SundryCreditorDtls>")
                            ElseIf Val(Mid(GlYear, 1, 4)) >= 2013 And Mid(Trim(tmp), 1, Len("<NotForPurposeOFBusOrProf>")) = "<NotForPurposeOFBusOrProf>" Then
                                STDup.WriteLine(head3)
                                STDup.WriteLine("             " & "</LoanAdv>")
                            Else
                                STDup.WriteLine(head3)
                            End If

                        End If
                    End If
                    ' After the TotOthDirectExpenses row, one OtherDirectExpenses block is written
                    ' for each PLSUB efile row with txt1 '8031' (escaped nature from txt2, amount
                    ' from txt3 as stored). Without such rows, a non-zero figure gives a single
                    ' "Others" block.
                    If TempType = "PL" And InStr(rsEFile.Fields("xmlhead").Value & "", "TotOthDirectExpenses", vbTextCompare) <> 0 Then
                        Dim rsTo As ADODB.Recordset
                        rsTo = New ADODB.Recordset
                        rsTo.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                        rsTo.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'PLSUB' and txt1='8031'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                        If rsTo.RecordCount > 0 Then
                            rsTo.MoveFirst()
                            While Not rsTo.EOF
                                STDup.WriteLine("<OtherDirectExpenses>")
                                STDup.WriteLine("<NatureOfDirectExpense>" & System.Security.SecurityElement.Escape(rsTo.Fields("txt2").Value & "") & "</NatureOfDirectExpense>")
                                STDup.WriteLine("<Amount>" & rsTo.Fields("txt3").Value & "" & "</Amount>")
                                STDup.WriteLine("</OtherDirectExpenses>")
                                rsTo.MoveNext()
                            End While
                        ElseIf Val(rsEFile.Fields("figure").Value & "") <> 0 Then
                            STDup.WriteLine("<OtherDirectExpenses>")
                            STDup.WriteLine("<NatureOfDirectExpense>Others</NatureOfDirectExpense>")
                            STDup.WriteLine("<Amount>" & Val(rsEFile.Fields("figure").Value & "") & "</Amount>")
                            STDup.WriteLine("</OtherDirectExpenses>")
                        End If
                        rsTo.Close()
                        rsTo = Nothing
                    End If
                    'GrossProfitTrnsfFrmTrdAcc
                    If TempType = "PL" And Val(Mid(GlYear, 1, 4)) >= 2019 And Trim(tmp) = "<CreditsToPL>" Then
                        While Not rsEFile.EOF
                            If Trim(rsEFile.Fields("xmlhead").Value & "") = "TotRevenueFrmOperations" Then
                                Exit While
                            End If
                            rsEFile.MoveNext()
                        End While
                        STDup.WriteLine("<GrossProfitTrnsfFrmTrdAcc>0</GrossProfitTrnsfFrmTrdAcc>")


                    End If
                    ' These closers match a substring anywhere in the written line, whether in the
                    ' opening or the closing tag, and the ElseIf chain means at most one fires per
                    ' row.
                    If InStr(tmp, "TotalDebtsManfctrngAcc", vbTextCompare) > 0 Then
                        STDup.WriteLine("</OpeningInventory>")
                    ElseIf InStr(tmp, "ClsngStckTotal", vbTextCompare) > 0 Then
                        STDup.WriteLine("</ClosingStock>")
                    ElseIf InStr(tmp, "CostOfGoodsPrdcd", vbTextCompare) > 0 Then
                        STDup.WriteLine("</ManufacturingAccount>")
                    ElseIf InStr(tmp, "GrossProfitFrmBusProf", vbTextCompare) > 0 Then
                        STDup.WriteLine("<IntradayTradingTurnOver>0</IntradayTradingTurnOver>")

                        STDup.WriteLine("<IntradayTradingIncome>0</IntradayTradingIncome>")
                        STDup.WriteLine("</TradingAccount>")
                        STDup.WriteLine("<PARTA_PL>")
                        STDup.WriteLine("<CreditsToPL>")
                    End If
                End If

                ' This single advance per pass is added to the extra advances and the forward scan
                ' made earlier in the loop body.
                rsEFile.MoveNext()
            End While
        End If
        rsEFile.Close()
        Finally
        ' The writer is closed in Finally, so buffered text is flushed and the file handle
        ' released even when a query or field read throws.
        STDup.Close()
        End Try


    End Sub

End Class
