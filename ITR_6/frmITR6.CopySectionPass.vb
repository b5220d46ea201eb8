' Copies one section of the client's XML text file, line by line, into a companion file named
' ClientPath plus "_Dup". The section runs from the first line containing StartStr through the
' first later line containing EndStr. On the way it rewrites the section by assessment year, read
' from the first four characters of GlYear: it inserts zero-valued blocks, reorders or drops
' lines, holds a line back to write it later, and adds elements built from rows of the efile and
' ret_dep1 tables. The companion is opened for appending, so each call adds its section after the
' previous ones, and a call with flg True ends the sequence by copying the companion over
' ClientPath and deleting it. The form-level state it shares includes the fs stream, GlYear,
' Glcode, con, the Sec flags and Loss1 to Loss4.
Imports System.IO

Partial Public Class frmITR6
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Only lines from the start line to the end line reach the companion file. When flg is True
    ''' the companion replaces ClientPath, so any part of ClientPath not copied by this call or an
    ''' earlier one is lost.
    ''' </summary>
    Private Sub edfunGeneral_2(ByVal StartStr As String, ByVal EndStr As String, Optional ByVal flg As Boolean = False)

        ' Stays 0 while the start line is being searched for. It is set to 1 after the start line
        ' has been processed, and from then on every line is processed without testing StartStr
        ' again.
        Dim flag As Integer = 0

        ' These flags record which carried-forward loss year block of ScheduleCFL has been
        ' entered. Each is cleared once its Loss text has been written.
        Dim flSpecLoss As Boolean = False
        Dim fl4BusLoss As Boolean = False
        Dim fl5OthserLoss As Boolean = False
        Dim fl6SpecLoss As Boolean = False

        ' fs is a form-level field and is closed through sr at the end.
        fs = New FileStream(ClientPath, FileMode.Open)
        ' Append keeps whatever earlier calls wrote, so sections pile up in the order the calls
        ' are made.
        Dim fsRet As New FileStream(ClientPath + "_Dup", FileMode.Append)

        Dim sw As New StreamWriter(fsRet)
        Dim sr As New StreamReader(fs)

        Dim str1 As String = ""
        Dim str2 As String = ""
        Dim str3 As String = ""

        Dim flgBus As Boolean = False
        Dim flgCapGain As Boolean = False
        Dim flgOthSource As Boolean = False
        Dim flgHouse As Boolean = False

        Dim NewWDV As Boolean = False

        If StartStr = "<ScheduleDOA >" And Val(Mid(GlYear, 1, 4)) >= 2018 Then
            NewWDV = True
        End If

        ' Client-side cursors make RecordCount return the real row count, which the checks below
        ' depend on. rs serves the efile lookups and rs1 the ret_dep1 lookup.
        Dim rs As New ADODB.Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        Dim rs1 As New ADODB.Recordset
        rs1.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        ' Holds the last BusOrgType line seen, so it can be repeated when extra organisation
        ' elements are generated at the end line.
        Dim BusOrdType As String = ""

        ' Peek returns -1 at end of file, so the loop also ends if EndStr never appears.
        Do While sr.Peek > -1

            Dim ss As String
            ss = sr.ReadLine()


            ' InStr with CompareMethod.Text ignores case and matches anywhere in the line.
            If flag = 1 Then
                GoTo pqr
            ElseIf InStr(ss, StartStr, CompareMethod.Text) <> 0 Then
                GoTo pqr
            Else
                GoTo abc
            End If

' Every step below works on ss. A step that empties ss keeps the line out of the common write near
' the bottom and out of the later tests.
pqr:

            'Changing A2 ITR2 XML ID ( AS per New Utility)
            If Val(Mid(GlYear, 1, 4)) >= 2019 And StartStr = "<ScheduleCYLA >" And (Trim(ss) = "<SpeculationIncome>" Or Trim(ss) = "<LTCG10Per>" Or Trim(ss) = "<OthSrcExclRaceHorseLottery>" Or Trim(ss) = "<TotalLossSetOff>") Then

                ' From 2019, each of these four ScheduleCYLA opening tags gets a new zero-valued
                ' block written straight to the output just before it: SpeculationIncome gets
                ' ProfGainUs115B, LTCG10Per gets STCGDTAARate, OthSrcExclRaceHorseLottery gets
                ' LTCGDTAARate and TotalLossSetOff gets IncOSDTAA. The original line is still
                ' written afterwards by the common write.
                If Trim(ss) = "<SpeculationIncome>" Then
                    sw.WriteLine("<ProfGainUs115B>")
                End If

                If Trim(ss) = "<LTCG10Per>" Then
                    sw.WriteLine("<STCGDTAARate>")
                End If


                If Trim(ss) = "<OthSrcExclRaceHorseLottery>" Then
                    sw.WriteLine("<LTCGDTAARate>")
                End If

                If Trim(ss) = "<TotalLossSetOff>" Then
                    sw.WriteLine("<IncOSDTAA>")
                End If

                sw.WriteLine("<IncCYLA>")
                sw.WriteLine("<IncOfCurYrUnderThatHead>0</IncOfCurYrUnderThatHead>")
                sw.WriteLine("<HPlossCurYrSetoff>0</HPlossCurYrSetoff>")

                ' ProfGainUs115B gets no BusLossSetoff line. These inserted lines go straight to
                ' the writer, so the BusLossSetoff reordering tests below never see them.
                If Trim(ss) = "<LTCG10Per>" Or Trim(ss) = "<OthSrcExclRaceHorseLottery>" Or Trim(ss) = "<TotalLossSetOff>" Then
                    sw.WriteLine("<BusLossSetoff>0</BusLossSetoff>") ''Changed for A2 of 2019
                End If

                sw.WriteLine("<OthSrcLossNoRaceHorseSetoff>0</OthSrcLossNoRaceHorseSetoff>")
                sw.WriteLine("<IncOfCurYrAfterSetOff>0</IncOfCurYrAfterSetOff>")
                sw.WriteLine("</IncCYLA>")

                If Trim(ss) = "<SpeculationIncome>" Then
                    sw.WriteLine("</ProfGainUs115B>")
                End If

                If Trim(ss) = "<LTCG10Per>" Then
                    sw.WriteLine("</STCGDTAARate>")
                End If


                If Trim(ss) = "<OthSrcExclRaceHorseLottery>" Then
                    sw.WriteLine("</LTCGDTAARate>")
                End If

                If Trim(ss) = "<TotalLossSetOff>" Then
                    sw.WriteLine("</IncOSDTAA>")
                End If

            End If


            ' Marks that a business head has been entered, so its next zero BusLossSetoff line is
            ' reordered by the block that follows.
            If StartStr = "<ScheduleCYLA >" And Val(Mid(GlYear, 1, 4)) >= 2018 And (Trim(ss) = "<BusProfExclSpecProf>" Or Trim(ss) = "<SpeculationIncome>" Or Trim(ss) = "<SpecifiedBusIncome>") Then

                flgBus = True

            End If


            ' The BusLossSetoff line is dropped and the next three lines are read ahead, with the
            ' third written first: following lines A, B, C come out as C, A, B. The lines read
            ' here skip every other test, including the EndStr check.
            If StartStr = "<ScheduleCYLA >" And Val(Mid(GlYear, 1, 4)) >= 2018 And Trim(ss) = "<BusLossSetoff>0</BusLossSetoff>" And flgBus = True Then

                ss = ""

                flgBus = False

                ss = sr.ReadLine()
                str1 = ss
                ss = sr.ReadLine()
                str2 = ss
                ss = sr.ReadLine()
                sw.WriteLine(ss)
                sw.WriteLine(str1)
                sw.WriteLine(str2)
                str1 = ""
                str2 = ""
                ss = ""

            End If

            ' Marks a capital gain head so that its next line containing BusLossSetoff is moved.
            If StartStr = "<ScheduleCYLA >" And Val(Mid(GlYear, 1, 4)) >= 2018 And (Trim(ss) = "<STCG15Per>" Or Trim(ss) = "<STCG30Per>" Or Trim(ss) = "<STCGAppRate>" Or Trim(ss) = "<LTCG10Per>" Or Trim(ss) = "<LTCG20Per>" Or Trim(ss) = "<ProfitFrmRaceHorse>") Then
                flgCapGain = True
            End If

            ' The BusLossSetoff line is kept but pushed back: for that line B followed by X, Y, Z,
            ' the output is Z, B, X, Y.
            If (StartStr = "<ScheduleCYLA >" And Val(Mid(GlYear, 1, 4)) >= 2018) And InStr(ss, "<BusLossSetoff>", CompareMethod.Text) And flgCapGain = True Then

                str1 = ss

                flgCapGain = False

                ss = sr.ReadLine()
                str2 = ss

                ss = sr.ReadLine()

                str3 = ss

                ss = sr.ReadLine()


                sw.WriteLine(ss)
                sw.WriteLine(str1)
                sw.WriteLine(str2)
                sw.WriteLine(str3)
                str1 = ""
                str2 = ""
                str3 = ""
                ss = ""
            End If


            If StartStr = "<ScheduleCYLA >" And Val(Mid(GlYear, 1, 4)) >= 2018 And Trim(ss) = "<OthSrcExclRaceHorseLottery>" Then
                flgOthSource = True
            End If

            ' Under OthSrcExclRaceHorseLottery the BusLossSetoff line is kept, the line after it
            ' is discarded, and the third line moves to the front: B, X, Y, Z come out as Z, B, Y.
            If (StartStr = "<ScheduleCYLA >" And Val(Mid(GlYear, 1, 4)) >= 2018) And InStr(ss, "<BusLossSetoff>", CompareMethod.Text) And flgOthSource = True Then

                str1 = ss

                flgOthSource = False

                ss = sr.ReadLine()
                ss = sr.ReadLine()

                str2 = ss

                ss = sr.ReadLine()


                sw.WriteLine(ss)
                sw.WriteLine(str1)
                sw.WriteLine(str2)
                str1 = ""
                str2 = ""
                str3 = ""
                ss = ""
            End If


            ' When the ReturnFileSec closing line arrives, values from the client's DATE9 efile
            ' row are written before it, because the closing line itself comes later through the
            ' common write. Quotes in Glcode are doubled so that the code stays one SQL literal.
            If ((Val(Mid(GlYear, 1, 4)) >= 2012 And Val(Mid(GlYear, 1, 4)) <= 2014) Or Sec1399) And StartStr = "<ReturnFileSec>" Then
                If InStr(ss, "</ReturnFileSec>", CompareMethod.Text) Then
                    rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'DATE9'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

                    If rs.RecordCount > 0 Then
                        ' AckNoOriginalReturn is written only before 2014. NoticeNo is written
                        ' unless the year is 2019 or later and Sec1399 is set.
                        If rs("txt1").Value & "" <> "" And Val(Mid(GlYear, 1, 4)) < 2014 Then
                            sw.WriteLine("      <AckNoOriginalReturn>" & rs("txt1").Value & "" & "</AckNoOriginalReturn>")
                        End If

                        If rs("txt2").Value & "" <> "" Then
                            If Not (Val(Mid(GlYear, 1, 4)) >= 2019 And Sec1399) Then 'Changes for A2,A3 of 2019
                                sw.WriteLine("      <NoticeNo>" & rs("txt2").Value & "" & "</NoticeNo>")
                            End If
                        End If


                        ' This means 2012 to 2014; for 2015 the block below writes NoticeDate.
                        If Val(Mid(GlYear, 1, 4)) >= 2012 And Val(Mid(GlYear, 1, 4)) <= 2014 Then
                            sw.WriteLine("      <NoticeDate>" & JalriviaDate(rs("date1").Value & "") & "</NoticeDate>")
                        End If
                    End If
                    rs.Close()
                End If
            End If
            ' For 2015 only the NoticeDate is written, and only when a DATE9 row exists.
            If Val(Mid(GlYear, 1, 4)) = 2015 And StartStr = "<ReturnFileSec>" Then
                If InStr(ss, "</ReturnFileSec>", CompareMethod.Text) Then
                    rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'DATE9'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

                    If rs.RecordCount > 0 Then
                        sw.WriteLine("      <NoticeDate>" & JalriviaDate(rs("date1").Value & "") & "</NoticeDate>")
                    End If
                    rs.Close()
                End If
            End If
            ' After 2015, a receipt number in txt1 replaces the original ReturnType line (ss is
            ' emptied) with a ReturnType taken from GLRetType, followed by the receipt and the
            ' original filing date. With no receipt but a date1 value, the notice date goes before
            ' the original line. When Sec153 is set, the original line is written first and the
            ' date follows it.
            If Val(Mid(GlYear, 1, 4)) > 2015 And StartStr = "<ReturnType>" Then
                If InStr(ss, "</ReturnType>", CompareMethod.Text) Then
                    rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'DATE9'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                    If rs.RecordCount > 0 Then
                        If rs("txt1").Value & "" <> "" Then
                            sw.WriteLine("      <ReturnType>" & GLRetType & "</ReturnType>")
                            sw.WriteLine("      <ReceiptNo>" & rs("txt1").Value & "" & "</ReceiptNo>")
                            sw.WriteLine("      <OrigRetFiledDate>" & JalriviaDate(rs("date3").Value & "") & "</OrigRetFiledDate>")
                            If (Sec1399 Or Sec92CD Or Sec153) And Val(Mid(GlYear, 1, 4)) <> 2015 Then
                                sw.WriteLine("      <NoticeDateUnderSec>" & JalriviaDate(rs("date1").Value & "") & "</NoticeDateUnderSec>")
                            End If
                            ss = ""
                        ElseIf rs("date1").Value & "" <> "" Then
                            If Sec153 And Val(Mid(GlYear, 1, 4)) >= 2016 Then
                                sw.WriteLine(ss)
                                ss = ""
                            End If
                            sw.WriteLine("      <NoticeDateUnderSec>" & JalriviaDate(rs("date1").Value & "") & "</NoticeDateUnderSec>")
                        End If
                    End If
                    rs.Close()
                End If
            End If
            ' Each line containing LossFrmSpecifiedBusCF> gets at most one Loss text written
            ' before it, tried in the order Loss1, Loss2, Loss3, Loss4. A text is used only if its
            ' block has been entered and the text is not empty. For example, if the previous-year
            ' block was seen but Loss1 is empty, Loss2 is written when the 2nd-year block has been
            ' seen.
            If Val(Mid(GlYear, 1, 4)) >= 2018 And StartStr = "<ScheduleCFL >" Then
                Select Case Trim(ss)
                    Case "<LossCFFromPrev4thYearFromAY>"
                        fl4BusLoss = True
                    Case "<LossCFFromPrev3rdYearFromAY>"
                        fl5OthserLoss = True
                    Case "<LossCFFromPrev2ndYearFromAY>"
                        fl6SpecLoss = True
                    Case "<LossCFFromPrevYrToAY>"
                        flSpecLoss = True
                End Select

                If InStr(ss, "LossFrmSpecifiedBusCF>", CompareMethod.Text) Then
                    If flSpecLoss And Loss1 <> "" Then
                        sw.WriteLine(Loss1)
                        flSpecLoss = False
                    ElseIf fl6SpecLoss And Loss2 <> "" Then
                        sw.WriteLine(Loss2)
                        fl6SpecLoss = False
                    ElseIf fl5OthserLoss And Loss3 <> "" Then
                        sw.WriteLine(Loss3)
                        fl5OthserLoss = False
                    ElseIf fl4BusLoss And Loss4 <> "" Then
                        sw.WriteLine(Loss4)
                        fl4BusLoss = False
                    End If
                End If

            End If

            ' Lines containing these depreciation tag texts are emptied, so they are not written.
            If NewWDV = True Then

                If InStr(ss, "WDVFirstDayOfPrevYr>", CompareMethod.Text) Or InStr(ss, "AddlnDeprOnGT180DayAdditions>", CompareMethod.Text) Or InStr(ss, "AddlnDeprOnLessThan180DayAdditions>", CompareMethod.Text) Or InStr(ss, "AddlnDeprOnAssetLessThan180Days>", CompareMethod.Text) Or InStr(ss, "<AddlnDeprDuringYearAdditions>", CompareMethod.Text) Then

                    ss = ""

                End If
            End If

            ' The two lines held back after AmtOfTaxWithCred are written just before the
            ' ScheduleMATC closing line.
            If Val(Mid(GlYear, 1, 4)) >= 2012 And Trim(StartStr) = "<ScheduleMATC >" Then
                If InStr(ss, "</ScheduleMATC>", CompareMethod.Text) Then
                    sw.WriteLine(str1)
                    sw.WriteLine(str2)
                End If
            End If
            ' The CompSharePercent line is held in str1 rather than written. It is written after
            ' the address block's closing line further down.
            If (Val(Mid(GlYear, 1, 4)) >= 2012 And StartStr = "<HoldingStatus>") And InStr(ss, "<CompSharePercent>", CompareMethod.Text) Then
                str1 = ss
            ElseIf (Val(Mid(GlYear, 1, 4)) >= 2012 And StartStr = "<ScheduleBA >") And InStr(ss, "</AssetOutsideIndiaFlg>", CompareMethod.Text) Then
                str1 = ss
            Else
                ' The held line goes out before the closing line of ScheduleBA or ITRScheduleUD,
                ' and the closing line itself follows at the common write.
                If (Val(Mid(GlYear, 1, 4)) >= 2012) And (((StartStr = "<ScheduleBA >" And InStr(ss, "</ScheduleBA>", CompareMethod.Text)) Or (StartStr = "<ITRScheduleUD >" And InStr(ss, "</ITRScheduleUD>", CompareMethod.Text)))) Then
                    sw.WriteLine(str1)
                End If
                ' At the BusOrganisation end line, the saved BusOrgType selects the ret_dep1 row
                ' type AMG1 to AMG4. Any other type opens nothing, and State 1 means a recordset
                ' was opened.
                If Val(Mid(GlYear, 1, 4)) >= 2012 And EndStr = "</BusOrganisation>" And Trim(ss) = Trim(EndStr) Then
                    If Trim(BusOrdType) = "<BusOrgType>AMALGAMATING</BusOrgType>" Then
                        rs1.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'AMG1'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                    ElseIf Trim(BusOrdType) = "<BusOrgType>AMALGAMATED</BusOrgType>" Then
                        rs1.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'AMG2'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                    ElseIf Trim(BusOrdType) = "<BusOrgType>DEMERGED</BusOrgType>" Then
                        rs1.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'AMG3'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                    ElseIf Trim(BusOrdType) = "<BusOrgType>RESULTING</BusOrgType>" Then
                        rs1.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'AMG4'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                    End If
                    If rs1.State = 1 Then
                        If rs1.RecordCount > 0 Then
                            rs1.MoveFirst()
                            Do While Not rs1.EOF
                                ' Each row adds a PAN and an address block to the organisation
                                ' element that is still open, with the country code fixed at 91.
                                sw.WriteLine("        <BusOrgPAN>" & rs1("fig_1").Value & "" & "</BusOrgPAN>")

                                If Val(Mid(GlYear, 1, 4)) >= 2017 Then
                                    sw.WriteLine("        <AddressDetailWithZipCode>")
                                Else
                                    sw.WriteLine("        <AddressDetail>")
                                End If
                                sw.WriteLine("            <AddrDetail>" & System.Security.SecurityElement.Escape(rs1("descr").Value & "") & "</AddrDetail>")
                                sw.WriteLine("            <CityOrTownOrDistrict>" & System.Security.SecurityElement.Escape(rs1("city").Value & "") & "</CityOrTownOrDistrict>")
                                sw.WriteLine("            <StateCode>" & rs1("state").Value & "" & "</StateCode>")
                                sw.WriteLine("            <CountryCode>91</CountryCode>")
                                sw.WriteLine("            <PinCode>" & rs1("pin").Value & "" & "</PinCode>")
                                If Val(Mid(GlYear, 1, 4)) >= 2017 Then
                                    sw.WriteLine("        </AddressDetailWithZipCode>")
                                Else
                                    sw.WriteLine("        </AddressDetail>")
                                End If
                                ' When another row follows, the current element is closed and a
                                ' new one started. This writes the closing line, then that line
                                ' with every slash removed (so </BusOrganisation> becomes
                                ' <BusOrganisation>), then the saved BusOrgType line and the next
                                ' row's name. After the loop, the common write closes the last
                                ' element.
                                If rs1.RecordCount > 1 Then
                                    rs1.MoveNext()
                                    If Not rs1.EOF Then
                                        sw.WriteLine(ss)
                                        sw.WriteLine(Replace(ss, "/", ""))
                                        sw.WriteLine(BusOrdType)
                                        sw.WriteLine("<CompName>" & System.Security.SecurityElement.Escape(rs1("name").Value & "") & "</CompName>")
                                    End If
                                Else
                                    ' With a single row, this ends the loop after one pass.
                                    rs1.MoveNext()
                                End If
                            Loop
                        End If
                        rs1.Close()
                    End If
                End If
                ' The BusOrgType line is saved for the end-line lookup and is still written below.
                If (Val(Mid(GlYear, 1, 4)) >= 2012 And StartStr = "<BusOrganisation>") And InStr(ss, "BusOrgType", CompareMethod.Text) Then
                    BusOrdType = ss
                End If
                ' The common write for processed lines.
                If Not ss = "" Then
                    sw.WriteLine(ss)
                End If
            End If


            ' The held CompSharePercent line goes right after the address closing tag, which is
            ' named AddressDetailWithZipCode from 2017.
            If Not str1 = "" And (Val(Mid(GlYear, 1, 4)) >= 2012 And Val(Mid(GlYear, 1, 4)) < 2017) And (StartStr = "<HoldingStatus>") And InStr(ss, "</AddressDetail>", CompareMethod.Text) Then
                sw.WriteLine(str1)
                str1 = ""
            End If
            If Not str1 = "" And Val(Mid(GlYear, 1, 4)) >= 2017 And (StartStr = "<HoldingStatus>") And InStr(ss, "</AddressDetailWithZipCode>", CompareMethod.Text) Then
                sw.WriteLine(str1)
                str1 = ""
            End If
            ' For 2012 and 2013, the line just after the ITRScheduleUD start line is read ahead
            ' and held until the section's closing line.
            If Val(Mid(GlYear, 1, 4)) >= 2012 And Trim(StartStr) = Trim(ss) And Trim(ss) = "<ITRScheduleUD >" And Val(Mid(GlYear, 1, 4)) < 2014 Then
                str1 = sr.ReadLine()
            End If
            ' The two lines after AmtOfTaxWithCred's closing tag are read ahead here, after that
            ' line has been written. The ScheduleMATC test above writes them before its closing
            ' line.
            If (Val(Mid(GlYear, 1, 4)) >= 2012 And Trim(StartStr) = "<ScheduleMATC >") And InStr(ss, "</AmtOfTaxWithCred>", CompareMethod.Text) Then
                str1 = sr.ReadLine()
                str2 = sr.ReadLine()
            End If


            ' Three lines follow the GrossTaxLiability line.
            ' <GrossTaxLiability>500</GrossTaxLiability> yields
            ' <GrossTaxPayable>500</GrossTaxPayable>, then a zero CreditUS115JD, then
            ' <TaxPaidUnderCredit>500</TaxPaidUnderCredit>.
            If (Val(Mid(GlYear, 1, 4)) >= 2012 And StartStr = "<EducationCess>") And InStr(ss, "</GrossTaxLiability>", CompareMethod.Text) Then
                sw.WriteLine(Replace(ss, "GrossTaxLiability", "GrossTaxPayable"))
                sw.WriteLine(" <CreditUS115JD>0</CreditUS115JD>")
                sw.WriteLine(Replace(ss, "GrossTaxLiability", "TaxPaidUnderCredit"))
            End If


            ' By this point the end line has already been written, so it is part of the copy.
            ' Lines consumed by the read-ahead blocks are never tested here.
            If InStr(ss, EndStr, CompareMethod.Text) Then
                Exit Do
            End If

            ' Reached only for processed lines, so the start line switches on processing for the
            ' rest of the file.
            flag = 1
abc:
        Loop
        ' Both streams must be closed before the copy, otherwise the reader would still hold
        ' ClientPath open.
        sr.Close()
        sw.Close()

        If flg = True Then
            ' The whole content of the "_Dup" file replaces ClientPath.
            Dim oldfilenew As New System.IO.FileInfo(ClientPath & "_Dup")
            ' Deleting the companion afterwards means the next sequence of calls starts from an
            ' empty file.
            Dim originalfilenew As System.IO.FileInfo = oldfilenew.CopyTo(ClientPath, True)
            oldfilenew.Delete()
        End If

    End Sub


End Class
