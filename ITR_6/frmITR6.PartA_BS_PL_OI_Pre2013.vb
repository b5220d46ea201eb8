' Appends one section of XML to the file at ClientPath & "_Dup", built from the ret_taxauditnew
' rows for the current Glcode whose d_type matches the requested section (BAL, PL or OI). Rows are
' read in pslno order, and each row becomes either a value element or the opening tag of a
' container whose closing tag is held until a later row marks a head break. Wrapper elements that
' are not stored as rows are opened and closed when particular tags pass by. Local flags and the
' OtherHead prefix carry nesting state from one row to the next, so the row order in the table
' sets the element order in the output.
Imports System.IO
Partial Public Class frmITR6
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' TempType picks the section: "BAL", "PL" or "OI" each select a different d_type, and no other
    ''' value opens a query.
    ''' </summary>
    Public Sub F_BSXML(ByVal TempType As String)
        ' Append mode adds each section after whatever earlier calls have already written to the
        ' same file.
        Dim Fs6 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim tmptable As ADODB.Recordset
        Dim sw6 As New StreamWriter(Fs6)
        Try
        Dim Body As String = ""
        Dim grossblockhead As String = ""
        Dim netblockhead As String = ""
        Dim totcwdhead As String = ""
        Dim vals As Double
        Dim temp As String
        Dim WDVFlg As Boolean = False
        Dim TDFlg As Boolean = False
        Dim CVEFlg As Boolean = False
        Dim NCEFlg As Boolean = False
        Dim OtherBody As Boolean = False
        Dim OtherHead As String = ""
        Temp = ""
        tmptable = New ADODB.Recordset
        tmptable.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        With tmptable
            If TempType = "BAL" Then
                .Open("select * from ret_taxauditnew where (d_type = 'BS_6' and code = '" & Replace(Trim(Glcode), "'", "''") & "') order by pslno", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            ElseIf TempType = "PL" Then
                ' Same table and code filter as the balance sheet query; only the d_type differs.
                .Open("select * from ret_taxauditnew where (d_type = 'PL_6' and code = '" & Replace(Trim(Glcode), "'", "''") & "') order by pslno", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            ElseIf TempType = "OI" Then
                ' For OI, rows with an empty xmlhead are left out, so every OI row produces a
                ' named element.
                .Open("select * from ret_taxauditnew where (d_type = 'OI_6' and code = '" & Replace(Trim(Glcode), "'", "''") & "' and (xmlhead <>'')) order by pslno", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            End If

            If .RecordCount > 0 Then
                .MoveFirst()
                Do While Not .EOF
                    Temp = ""
                    vals = 0
                    ' Indentation follows the first non-empty description column: descr1 gives 11
                    ' spaces, descr2 gives 13, descr3 gives 15, descr4 gives 17. A row with all
                    ' four empty gets no indent. For example, a row with only descr2 filled is
                    ' written at 13 spaces, and its head break closes the pending 11-space
                    ' container.
                    If ((.Fields("descr1").Value) & "") <> "" Then
                        vals = 11
                    ElseIf ((.Fields("descr2").Value) & "") <> "" Then
                        vals = 13
                    ElseIf ((.Fields("descr3").Value) & "") <> "" Then
                        vals = 15
                    ElseIf ((.Fields("descr4").Value) & "") <> "" Then
                        vals = 17
                    End If
                    ' From the year 2017 onward (the first four characters of GlYear, e.g.
                    ' "2017-18" gives 2017), extra zero-valued elements are written before two OI
                    ' tags, with no matching rows in the table.
                    If Val(Mid(GlYear, 1, 4)) >= 2017 And TempType = "OI" Then
                        If ((.Fields("xmlhead").Value) & "") = "NonComp40aiiiChapXVIIBAmt" Then
                            sw6.WriteLine("<NonComp40aibChapXVIIBAmt>0</NonComp40aibChapXVIIBAmt>")
                        End If
                        If ((.Fields("xmlhead").Value) & "") = "ProfTaxAmtUs41" Then
                            sw6.WriteLine("<DeemedProfUs33AB>0</DeemedProfUs33AB>")
                            sw6.WriteLine("<DeemedProfUs33ABA>0</DeemedProfUs33ABA>")
                            sw6.WriteLine("<DeemedProfUs33AC>0</DeemedProfUs33AC>")
                        End If
                    End If
                    ' At this point Temp holds only the indented opening tag; the branches below
                    ' decide whether a value and closing tag are appended.
                    Temp = Space(vals) & "<" & Trim((.Fields("xmlhead").Value) & "") & ">"

                    ' Rows whose fig is false, and certain total or result tags, become complete
                    ' value elements. Every other row is a container: only its opening tag is
                    ' written, and its closing tag is saved for the depth given by vals.
                    If ((.Fields("fig").Value) & "") = False _
                    Or UCase(Strings.Left(Trim((.Fields("xmlhead").Value) & ""), 3)) = "TOT" Or UCase(Trim((.Fields("xmlhead").Value) & "")) = "NETBLOCK" Or UCase(Trim((.Fields("xmlhead").Value) & "")) = "PBT" Or UCase(Trim((.Fields("xmlhead").Value) & "")) = "PBIDTA" Or UCase(Trim((.Fields("xmlhead").Value) & "")) = "PROFITAFTERTAX" Or UCase(Trim((.Fields("xmlhead").Value) & "")) = "AMTAVLAPPR" Or UCase(Trim((.Fields("xmlhead").Value) & "")) = UCase("ProprietorAccBalTrf") Or UCase(Trim((.Fields("xmlhead").Value) & "")) = UCase("PartnerAccBalTrf") Or UCase(Trim((.Fields("xmlhead").Value) & "")) = UCase("BalToBalSheet") Then
                        If TempType = "OI" Then
                            ' A few OI elements need codes rather than numbers: a zero stock
                            ' valuation becomes 2, and the method-change flag maps 0 to N and 1 to
                            ' Y. Any other figure is written as its numeric value.
                            If ((Trim(temp) = "<ValRawMaterial>") Or (Trim(temp) = "<ValFinishedGoods>")) And Val((.Fields("figure").Value) & "") = 0 Then
                                Temp = Temp & "2</" & Trim((.Fields("xmlhead").Value) & "") & ">"
                            ElseIf (Trim(temp) = "<ChngStockValMetFlg>") And Val((.Fields("figure").Value) & "") = 0 Then
                                Temp = Temp & "N</" & Trim((.Fields("xmlhead").Value) & "") & ">"
                            ElseIf (Trim(temp) = "<ChngStockValMetFlg>") And Val((.Fields("figure").Value) & "") = 1 Then
                                Temp = Temp & "Y</" & Trim((.Fields("xmlhead").Value) & "") & ">"
                            Else
                                Temp = temp & Val((.Fields("figure").Value) & "") & "</" & Trim((.Fields("xmlhead").Value) & "") & ">"
                            End If
                        Else
                            Temp = temp & Val((.Fields("figure").Value) & "") & "</" & Trim((.Fields("xmlhead").Value) & "") & ">"
                        End If
                    Else
                        ' Each depth keeps one pending closing tag, so a new container at the same
                        ' depth replaces the earlier unwritten one.
                        If Trim((.Fields("descr1").Value) & "") <> "" Then
                            Body = Space(11) & "</" & Trim((.Fields("xmlhead").Value) & "") & ">"
                        ElseIf Trim((.Fields("descr2").Value) & "") <> "" Then
                            grossblockhead = Space(13) & "</" & Trim((.Fields("xmlhead").Value) & "") & ">"
                        ElseIf Trim((.Fields("descr3").Value) & "") <> "" Then
                            netblockhead = Space(15) & "</" & Trim((.Fields("xmlhead").Value) & "") & ">"
                        ElseIf Trim((.Fields("descr4").Value) & "") <> "" Then
                            totcwdhead = Space(17) & "</" & Trim((.Fields("xmlhead").Value) & "") & ">"
                        End If
                    End If
                    ' MiscAdjust wraps the balance sheet rows from MiscExpndr through
                    ' TotMiscAdjust; its closing tag is written further down.
                    If InStr(1, Temp, "<MiscExpndr>", CompareMethod.Text) And TempType = "BAL" Then
                        sw6.WriteLine(Space(11) & "<MiscAdjust>")
                    End If
                    ' For PL in any year except "2007-08", this element is written under the
                    ' AnyOtherAppr name instead.
                    If InStr(1, Temp, "TaxOnDividendForEarYr", CompareMethod.Text) And TempType = "PL" And GlYear <> "2007-08" Then
                        sw6.WriteLine(Replace(Temp, "TaxOnDividendForEarYr", "AnyOtherAppr"))
                    Else
                        ' Freight closes the DutyTaxPay wrapper opened after Purchases, and its
                        ' own line is written without the extra two-space prefix.
                        If InStr(1, Temp, "<Freight>", CompareMethod.Text) And TempType = "PL" Then
                            sw6.WriteLine(Space(11) & "</DutyTaxPay>")
                            OtherBody = False
                            OtherHead = ""
                        End If
                        ' After the AmtDisallUs40 row is seen, each following OI line (that row
                        ' included) is written with its first two characters removed, except
                        ' AmtDisallUs40PyNowAll. This lasts until the next 13-level head break
                        ' closes the group.
                        If InStr(1, Temp, "<AmtDisallUs40>", CompareMethod.Text) And TempType = "OI" Then
                            TDFlg = True
                        End If
                        If TDFlg = True Then
                            If InStr(1, Temp, "<AmtDisallUs40PyNowAll>", CompareMethod.Text) And TempType = "OI" Then
                                sw6.WriteLine(Temp)
                            Else
                                sw6.WriteLine(Mid(Temp, 3))
                            End If
                        ElseIf InStr(1, Temp, "<MethodOfAcct>", CompareMethod.Text) And TempType = "OI" Then
                            ' The method of accounting comes from the first two OI rows by slno.
                            ' The first row's Figure decides CASH or MERC, with MERC as the
                            ' default. The second row's Figure decides Y or N, with N as the
                            ' default.
                            Dim tempreo As New ADODB.Recordset
                            tempreo.Open("select * from ret_taxauditnew where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'OI_6' and slno < 3 order by slno", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                            If tempreo.RecordCount > 0 Then
                                tempreo.MoveFirst()
                                If Not IsDBNull((tempreo.Fields("Figure").Value) & "") Then
                                    If Trim((tempreo.Fields("Figure").Value) & "") = "Cash System" Then
                                        sw6.WriteLine(Space(11) & "<MethodOfAcct>CASH</MethodOfAcct>")
                                    Else
                                        sw6.WriteLine(Space(11) & "<MethodOfAcct>MERC</MethodOfAcct>")
                                    End If
                                Else
                                    sw6.WriteLine(Space(11) & "<MethodOfAcct>MERC</MethodOfAcct>")
                                End If
                                tempreo.MoveNext()
                                If Not tempreo.EOF AndAlso Not IsDBNull((tempreo.Fields("Figure").Value) & "") Then
                                    If Trim((tempreo.Fields("Figure").Value) & "") = "Yes" Then
                                        sw6.WriteLine(Space(11) & "<ChangeInAcctMethFlg>Y</ChangeInAcctMethFlg>")
                                    Else
                                        sw6.WriteLine(Space(11) & "<ChangeInAcctMethFlg>N</ChangeInAcctMethFlg>")
                                    End If
                                Else
                                    sw6.WriteLine(Space(11) & "<ChangeInAcctMethFlg>N</ChangeInAcctMethFlg>")
                                End If
                            Else
                                sw6.WriteLine(Space(11) & "<MethodOfAcct>MERC</MethodOfAcct>")
                                sw6.WriteLine(Space(11) & "<ChangeInAcctMethFlg>N</ChangeInAcctMethFlg>")
                            End If
                            tempreo.Close()
                            tempreo = Nothing
                            ' The outer row after MethodOfAcct is skipped, since both flags were
                            ' written from the query above. If that skip reaches the end, the
                            ' cursor steps back so the loop's own MoveNext lands on EOF. The
                            ' head-break test below then reads the skipped row.
                            .MoveNext()
                            If .EOF Then .MovePrevious()
                        Else
                            ' OtherHead adds two spaces while an inserted wrapper such as
                            ' DutyTaxPay or ExciseCustomsVAT is open.
                            sw6.WriteLine(OtherHead & Temp)

                        End If
                    End If
                    ' Either 43B disallowance tag opens an AmtUs43B wrapper two spaces deeper. The
                    ' next 13-level head break closes it and then writes the pending 11-level
                    ' closing tag.
                    If InStr(1, Temp, "<AmtDisallUs43BPyNowAll>", CompareMethod.Text) And TempType = "OI" Then
                        sw6.WriteLine(Space(vals) & "  <AmtUs43B>")
                        WDVFlg = True
                        OtherHead = "  "
                    End If
                    If InStr(1, Temp, "<AmtDisall43B>", CompareMethod.Text) And TempType = "OI" Then
                        sw6.WriteLine(Space(vals) & "  <AmtUs43B>")
                        WDVFlg = True
                        OtherHead = "  "
                    End If

                    ' The OI ExciseCustomsVAT wrapper uses NCEFlg and is closed at a head break.
                    ' The PL wrapper of the same name uses CVEFlg and is closed by its total row.
                    If InStr(1, Temp, "<AmtExciseCustomsVATOutstanding>", CompareMethod.Text) And TempType = "OI" Then
                        sw6.WriteLine(Space(vals) & "  <ExciseCustomsVAT>")
                        NCEFlg = True
                        OtherHead = "  "
                    End If

                    If InStr(1, Temp, "<TotExciseCustomsVAT>", CompareMethod.Text) And TempType = "PL" And CVEFlg = True Then
                        sw6.WriteLine(Space(13) & "</ExciseCustomsVAT>")
                        CVEFlg = False
                        OtherHead = ""
                    End If

                    ' The TotFundSrc row marks the switch from the FundSrc block to FundApply, and
                    ' both tags are written at depth 7.
                    If InStr(1, Temp, "<TotFundSrc>", CompareMethod.Text) And TempType = "BAL" Then
                        sw6.WriteLine(Space(7) & "</FundSrc>")
                        sw6.WriteLine(Space(7) & "<FundApply>")
                    End If
                    If InStr(1, Temp, "<TotMiscAdjust>", CompareMethod.Text) And TempType = "BAL" Then
                        sw6.WriteLine(Space(11) & "</MiscAdjust>")
                    End If
                    ' After the credits total, the debit side opens with two nested wrappers. PBT
                    ' later closes DebitPlAcnt and opens TaxProvApprFor6, and BalToBalSheet closes
                    ' the remaining two.
                    If InStr(1, Temp, "<TotCreditsToPL>", CompareMethod.Text) And TempType = "PL" Then
                        sw6.WriteLine(Space(7) & "</CreditsToPL>")
                        sw6.WriteLine(Space(7) & "<DebitsToPLFor6>")
                        sw6.WriteLine(Space(7) & "<DebitPlAcnt>")
                    End If
                    ' Purchases is written first, then the DutyTaxPay wrapper opens. Later lines
                    ' get the two-space prefix until Freight closes the wrapper.
                    If InStr(1, Temp, "<Purchases>", CompareMethod.Text) And TempType = "PL" Then
                        sw6.WriteLine(Space(11) & "<DutyTaxPay>")
                        OtherBody = True
                        OtherHead = "  "
                    End If
                    If InStr(1, Temp, "<RatesTaxesPays>", CompareMethod.Text) And TempType = "PL" Then
                        sw6.WriteLine(Space(13) & "<ExciseCustomsVAT>")
                        CVEFlg = True
                        OtherHead = "  "
                    End If
                    If InStr(1, Temp, "<PBT>", CompareMethod.Text) And TempType = "PL" Then
                        sw6.WriteLine(Space(7) & "</DebitPlAcnt>")
                        sw6.WriteLine(Space(7) & "<TaxProvApprFor6>")
                    End If
                    If InStr(1, Temp, "<BalToBalSheet>", CompareMethod.Text) And TempType = "PL" Then
                        sw6.WriteLine(Space(7) & "</TaxProvApprFor6>")
                        sw6.WriteLine(Space(7) & "</DebitsToPLFor6>")
                    End If

                    ' A head break writes the closing tag saved one level above the current row:
                    ' vals 13 closes the 11-level container, 15 the 13-level one, and 17 the
                    ' 15-level one. At 13, any open inserted wrapper is closed first and its flag
                    ' cleared.
                    If ((.Fields("headbreak").Value) & "") = True Then
                        If vals = 13 Then 'used 13line
                            If TDFlg = True Then
                                TDFlg = False
                                sw6.WriteLine(Space(11) & "</AmtDisallUs40>")
                            ElseIf WDVFlg = True Then
                                WDVFlg = False
                                sw6.WriteLine(Space(vals) & "  </AmtUs43B>")
                                sw6.WriteLine(Body)
                                OtherHead = ""
                            ElseIf NCEFlg = True Then
                                NCEFlg = False
                                sw6.WriteLine(Space(vals) & "  </ExciseCustomsVAT>")
                                sw6.WriteLine(Body)
                                OtherHead = ""
                            ElseIf OtherBody = True Or CVEFlg = True Then
                                sw6.WriteLine("  " & Body)
                            Else
                                sw6.WriteLine(Body)
                            End If
                        ElseIf vals = 15 Then
                            sw6.WriteLine(grossblockhead)
                        ElseIf vals = 17 Then
                            sw6.WriteLine(netblockhead)
                        End If
                    End If
                    .MoveNext()
                Loop
            End If
            .Close()
        End With
        Finally
            ' Closing the writer flushes the buffered XML and also closes the underlying file
            ' stream, even when an error ends the loop early.
            sw6.Close()
        End Try
    End Sub

End Class
