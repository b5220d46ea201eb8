' Writes the capital-gains schedule of an income-tax return as hand-built XML text and appends it
' to the file at ClientPath & "_Dup". CapGain_2019 reads the client's rows from the efile table,
' selected by code and type, and from the ret_cgain table, then writes the sections in a fixed
' order: short-term gains, long-term gains, deduction claims, current-year losses, accrual by date
' range, and finally raw LTCG112A text. While it writes the gain sections, it adds amounts into
' five local rate-bucket totals, and the losses section is built from those totals. The first four
' characters of GlYear decide which elements exist. CgField keeps reads from an empty ret_cgain
' result at 0 instead of failing. The method depends on con, Glcode, GlYear and ClientPath, and it
' sets CFIG1 to CFIG5, none of which are declared here.
Imports System.IO
Imports ADODB
Partial Public Class frmITR6
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The caller must supply an open connection in con, the client code in Glcode, and a GlYear
    ''' whose first four characters are a year. Val(Mid(GlYear, 1, 4)) turns "2019-20" into 2019,
    ''' and every version switch below compares that number. rs1 and rs2 are reused for many
    ''' queries, so each Open must be matched by a Close before the next Open on the same object,
    ''' because ADO refuses to open a recordset that is already open.
    ''' </summary>
    Private Sub CapGain_2019()
        Dim nFile As FileStream
        Dim nWriter As StreamWriter
        ' ee is the sum of num3 over the client's S_2015_DEEM rows. It is subtracted from three
        ' SaleOnOtherAssets amounts and added back in TotalAmtDeemedStcg, so the same amount moves
        ' out of the ordinary short-term figures and into the deemed figure.
        Dim ee As Double = 0
        ' B1 is the long-term counterpart of ee, summed from L_2015_DEEM rows and used the same
        ' way in SaleofAssetNA and TotalAmtDeemedLtcg. Both stay 0 before 2015 because the queries
        ' that fill them are skipped.
        Dim B1 As Double = 0
        ' c receives txt4 of the OLDCAP1 row and stays 0 when that row is missing. It is added to
        ' TotalLTCG, IncChargeableHeadCapGain and the LTCG_PER_10 income, but never to q_ltcg.
        Dim c As Double
        c = 0
        ' n_stcg, o_stcg, p_stcg, q_ltcg and r_ltcg are running totals, one for each rate bucket
        ' of the CurrYrLosses block: short-term 15%, short-term 30%, short-term at applicable
        ' rate, long-term 10% and long-term 20%. A negative total is reported as a loss to set
        ' off, and a positive one as current-year income.
        Dim n_stcg As Double = 0
        Dim o_stcg As Double = 0
        Dim p_stcg As Double = 0
        Dim q_ltcg As Double = 0
        Dim r_ltcg As Double = 0
        Dim rs1 As New ADODB.Recordset
        ' CursorLocation 3 is ADO's client-side cursor. Together with the static cursor type 3
        ' passed to each Open, it makes RecordCount return the real number of rows, and every
        ' "RecordCount > 0" test below depends on that.
        rs1.CursorLocation = 3
        Dim rs2 As New ADODB.Recordset
        rs2.CursorLocation = 3
        ' FileMode.Append creates the file if it is missing and otherwise writes after its
        ' existing content. This method writes only the ScheduleCG part and the LTCG112A text.
        ' nWriter is closed in the Finally block at the end, so an exception below still closes it.
        nFile = New FileStream(ClientPath & "_Dup", FileMode.Append)
        ' The StreamWriter buffers text in memory; nothing is guaranteed to be in the file until
        ' the writer is closed in the Finally block.
        nWriter = New StreamWriter(nFile)
        Try
        Dim Temp1 As String
        Dim Temp2 As String = ""
        ' Single quotes are doubled because the code is pasted inside SQL string literals. A code
        ' such as AB'1 becomes AB''1; without this, the apostrophe would end the literal early and
        ' break every query that follows.
        Dim sqlCode As String = Trim(Glcode).Replace("'", "''")
        ' From 2015 onward the two deemed-gain totals are fetched first, because ee and B1 are
        ' needed inside the gain sections before the per-row deemed listings are written further
        ' down.
        If Val(Mid(GlYear, 1, 4)) >= 2015 Then
            rs2.Open("select sum(num3) as [TTT] from efile where code = '" & sqlCode & "' and type = 'L_2015_DEEM'", con, 3, 3)
            If rs2.RecordCount > 0 Then
                rs2.MoveLast()
                ' SUM returns one row even when no rows match. Its Null value becomes "" through &
                ' "", and Val("") gives 0, so a client with no deemed rows gets ee or B1 of 0.
                B1 = Val(rs2("ttt").Value & "")
            End If
            rs2.Close()
            rs2.Open("select sum(num3) as [TTT] from efile where code = '" & sqlCode & "' and type = 'S_2015_DEEM'", con, 3, 3)
            If rs2.RecordCount > 0 Then
                rs2.MoveLast()
                ee = Val(rs2("ttt").Value & "")
            End If
            rs2.Close()
        End If
        ' From here to </ScheduleCG>, every opening and closing tag is written by hand in
        ' sequence. Any line added or moved must keep the element order and nesting balanced.
        nWriter.WriteLine("<ScheduleCG>")
        nWriter.WriteLine("<ShortTermCapGain>")
        ' Only the current, first row of Cap2014_1 is read, and any further rows for the same code
        ' are ignored. Each column goes through Val(... & ""), so a Null yields 0 instead of
        ' raising an error.
        rs1.Open("select * from efile where code = '" & sqlCode & "' and type = 'Cap2014_1'", con, 3, 3)

        If rs1.RecordCount > 0 Then
            nWriter.WriteLine("<SaleofLandBuild>")
            nWriter.WriteLine("<SaleofLandBuildDtls>")
            ' Val keeps only the leading numeric part of the text, so a stored value like
            ' "1500abc" is written as 1500.
            nWriter.WriteLine("<FullConsideration>" & Val(rs1("num1").Value & "") & "</FullConsideration>")
            nWriter.WriteLine("<PropertyValuation>" & Val(rs1("num2").Value & "") & "</PropertyValuation>")
            nWriter.WriteLine("<FullConsideration50C>" & Val(rs1("num3").Value & "") & "</FullConsideration50C>")
            nWriter.WriteLine("<AquisitCost>" & Val(rs1("num4").Value & "") & "</AquisitCost>")
            nWriter.WriteLine("<ImproveCost>" & Val(rs1("num5").Value & "") & "</ImproveCost>")
            nWriter.WriteLine("<ExpOnTrans>" & Val(rs1("num6").Value & "") & "</ExpOnTrans>")
            nWriter.WriteLine("<TotalDedn>" & Val(rs1("num7").Value & "") & "</TotalDedn>")
            nWriter.WriteLine("<Balance>" & Val(rs1("num8").Value & "") & "</Balance>")
            nWriter.WriteLine("<ExemptionOrDednUs54>")
            ' FillExDet is called with selector 1 and this same writer, so whatever it writes
            ' lands between the opening ExemptionOrDednUs54 tag and ExemptionGrandTotal. The grand
            ' total itself comes from num9 of this row.
            FillExDet(1, nWriter)
            nWriter.WriteLine("<ExemptionGrandTotal>" & Val(rs1("num9").Value & "") & "</ExemptionGrandTotal>")
            nWriter.WriteLine("</ExemptionOrDednUs54>")
            nWriter.WriteLine("<CapgainonAssets>" & Val(rs1("num10").Value & "") & "</CapgainonAssets>")
            ' The land-and-building gain num10 counts toward the short-term applicable-rate
            ' bucket, p_stcg.
            p_stcg = p_stcg + Val(rs1("num10").Value & "")

            ' Short-term buyer rows are the CAP_H_B rows marked new1 = 'S'; the long-term section
            ' reads the 'L' rows. Every matching row is written, and the wrapper element is left
            ' out when none exist.
            rs2.Open("select * from efile where code = '" & sqlCode & "' and type = 'CAP_H_B' and new1 = 'S'", con, 3, 3)
            If rs2.RecordCount > 0 Then
                nWriter.WriteLine("<TrnsfImmblPrprty>")

                ' The While loop starts at the first row because a freshly opened recordset is
                ' positioned there. MoveNext at the end of each pass is what eventually makes EOF
                ' true.
                While Not rs2.EOF
                    nWriter.WriteLine("<TrnsfImmblPrprtyDtls>")
                    ' Buyer name and address are free text, so SecurityElement.Escape turns &, <,
                    ' >, quotes and apostrophes into entities to keep the XML well formed. PAN,
                    ' share, amount and pin are written exactly as stored.
                    nWriter.WriteLine("<NameOfBuyer>" & System.Security.SecurityElement.Escape(rs2("txt1").Value & "") & "</NameOfBuyer>")
                    ' The PANofBuyer element is left out entirely when txt2 is empty or only
                    ' spaces, rather than being written with an empty value.
                    If Trim(rs2("txt2").Value & "") <> "" Then
                        nWriter.WriteLine("<PANofBuyer>" & rs2("txt2").Value & "</PANofBuyer>")
                    End If
                    nWriter.WriteLine("<PercentageShare>" & rs2("txt3").Value & "</PercentageShare>")
                    nWriter.WriteLine("<Amount>" & rs2("num1").Value & "</Amount>")
                    nWriter.WriteLine("<AddressOfProperty>" & System.Security.SecurityElement.Escape(rs2("txtmem").Value & "") & "</AddressOfProperty>")
                    nWriter.WriteLine("<PinCode>" & rs2("txt4").Value & "</PinCode>")
                    nWriter.WriteLine("</TrnsfImmblPrprtyDtls>")
                    rs2.MoveNext()
                End While

                nWriter.WriteLine("</TrnsfImmblPrprty>")
            End If
            rs2.Close()
            ' These closing tags belong to the two elements opened at the top of this If, so they
            ' are written only when a Cap2014_1 row exists.
            nWriter.WriteLine("</SaleofLandBuildDtls>")
            nWriter.WriteLine("</SaleofLandBuild>")
        End If
        rs1.Close()
        ' Only the current row of ret_cgain is read. When the client has no row, the slump-sale
        ' block is still written with zeros, so the element is present either way.
        rs1.Open("select * from ret_cgain where code = '" & sqlCode & "'", con, 3, 3)
        If rs1.RecordCount > 0 Then
            nWriter.WriteLine("<SlumpSaleInStcg>")
            nWriter.WriteLine("<FullConsideration>" & Val(rs1("fig_s_s1").Value & "") & "</FullConsideration>")
            nWriter.WriteLine("<NetWorthOfDivision>" & Val(rs1("fig_s_s2").Value & "") & "</NetWorthOfDivision>")
            nWriter.WriteLine("<CapgainonAssets>" & Val(rs1("fig_s_s5").Value & "") & "</CapgainonAssets>")
            nWriter.WriteLine("</SlumpSaleInStcg>")
        Else
            ' The zero-filled copy has the same children as the data branch, so the output
            ' structure does not depend on the table contents.
            nWriter.WriteLine("<SlumpSaleInStcg>")
            nWriter.WriteLine("<FullConsideration>" & CStr(0) & "</FullConsideration>")
            nWriter.WriteLine("<NetWorthOfDivision>" & CStr(0) & "</NetWorthOfDivision>")
            nWriter.WriteLine("<CapgainonAssets>" & CStr(0) & "</CapgainonAssets>")
            nWriter.WriteLine("</SlumpSaleInStcg>")
        End If
        rs1.Close()


        ' The equity and mutual-fund block needs two rows. NCAP1 supplies the consideration and
        ' the first three deductions; rs1 is then closed and reopened on NCAP2 for the rest. With
        ' no NCAP1 row, the whole EquityMFonSTT element is left out.
        rs1.Open("select * from efile where code = '" & sqlCode & "' and type = 'NCAP1'", con, 3, 3)

        If rs1.RecordCount > 0 Then
            nWriter.WriteLine("<EquityMFonSTT>")
            ' The section code is a fixed literal, not read from the data.
            nWriter.WriteLine("<MFSectionCode>1A</MFSectionCode>")
            nWriter.WriteLine("<EquityMFonSTTDtls>")
            nWriter.WriteLine("<FullConsideration>" & Val(rs1("txt1").Value & "") & "</FullConsideration>")
            nWriter.WriteLine("<DeductSec48>")
            nWriter.WriteLine("<AquisitCost>" & Val(rs1("txt2").Value & "") & "</AquisitCost>")
            nWriter.WriteLine("<ImproveCost>" & Val(rs1("txt3").Value & "") & "</ImproveCost>")
            nWriter.WriteLine("<ExpOnTrans>" & Val(rs1("num1").Value & "") & "</ExpOnTrans>")
            rs1.Close()
            ' From this point rs1 holds NCAP2, so the Close after End If closes NCAP2 when this
            ' block ran and NCAP1 when it did not.
            rs1.Open("select * from efile where code = '" & sqlCode & "' and type = 'NCAP2'", con, 3, 3)
            nWriter.WriteLine("<TotalDedn>" & Val(rs1("txt1").Value & "") & "</TotalDedn>")
            nWriter.WriteLine("</DeductSec48>")
            nWriter.WriteLine("<BalanceCG>" & Val(rs1("txt2").Value & "") & "</BalanceCG>")
            nWriter.WriteLine("<LossSec94of7Or94of8>" & Val(rs1("txt3").Value & "") & "</LossSec94of7Or94of8>")
            nWriter.WriteLine("<CapgainonAssets>" & Val(rs1("num1").Value & "") & "</CapgainonAssets>")
            ' This gain is the only amount that feeds n_stcg, the short-term 15% bucket.
            n_stcg = n_stcg + Val(rs1("num1").Value & "")

            nWriter.WriteLine("</EquityMFonSTTDtls>")

            nWriter.WriteLine("</EquityMFonSTT>")
        End If

        rs1.Close()
        ' Both NRI blocks are fixed zeros. The four unquoted-share fields appear only from 2018,
        ' matching the same gate in SaleOnOtherAssets below.
        nWriter.WriteLine("<NRITransacSec48Dtl>")
        nWriter.WriteLine("<NRItaxSTTPaid>0</NRItaxSTTPaid>")
        nWriter.WriteLine("<NRItaxSTTNotPaid>0</NRItaxSTTNotPaid>")
        nWriter.WriteLine("</NRITransacSec48Dtl>")
        nWriter.WriteLine("<NRISecur115AD>")

        If Val(Mid(GlYear, 1, 4)) >= 2018 Then
            nWriter.WriteLine("<FullValueConsdRecvUnqshr>0</FullValueConsdRecvUnqshr>")
            nWriter.WriteLine("<FairMrktValueUnqshr>0</FairMrktValueUnqshr>")
            nWriter.WriteLine("<FullValueConsdSec50CA>0</FullValueConsdSec50CA>")
            nWriter.WriteLine("<FullValueConsdOthUnqshr>0</FullValueConsdOthUnqshr>")
        End If
        nWriter.WriteLine("<FullConsideration>0</FullConsideration>")
        nWriter.WriteLine("<DeductSec48>")
        nWriter.WriteLine("<AquisitCost>0</AquisitCost>")
        nWriter.WriteLine("<ImproveCost>0</ImproveCost>")
        nWriter.WriteLine("<ExpOnTrans>0</ExpOnTrans>")
        nWriter.WriteLine("<TotalDedn>0</TotalDedn>")
        nWriter.WriteLine("</DeductSec48>")
        nWriter.WriteLine("<BalanceCG>0</BalanceCG>")
        nWriter.WriteLine("<LossSec94of7Or94of8>0</LossSec94of7Or94of8>")
        nWriter.WriteLine("<CapgainonAssets>0</CapgainonAssets>")
        nWriter.WriteLine("</NRISecur115AD>")

        ' This ret_cgain recordset stays open until after TotalSTCG. Every read goes through
        ' CgField, which returns 0 when the client has no ret_cgain row, so the section is written
        ' with zeros instead of failing at EOF.
        rs1.Open("select * from ret_cgain where code = '" & sqlCode & "'", con, 3, 3)


        nWriter.WriteLine("<SaleOnOtherAssets>")
        If Val(Mid(GlYear, 1, 4)) >= 2018 Then
            ' txt1 of the SHR_OTH row fills three of the unquoted-share elements and txt2 fills
            ' the fourth. The long-term SaleofAssetNA block later reads txt3 and txt4 of the same
            ' row.
            rs2.Open("select * from efile  where code  = '" & sqlCode & "' and  type  = 'SHR_OTH'", con, 3, 3)
            If rs2.RecordCount > 0 Then
                nWriter.WriteLine("<FullValueConsdRecvUnqshr>" & Val(rs2("txt1").Value & "") & "</FullValueConsdRecvUnqshr>")
                nWriter.WriteLine("<FairMrktValueUnqshr>" & Val(rs2("txt1").Value & "") & "</FairMrktValueUnqshr>")
                nWriter.WriteLine("<FullValueConsdSec50CA>" & Val(rs2("txt1").Value & "") & "</FullValueConsdSec50CA>")
                nWriter.WriteLine("<FullValueConsdOthUnqshr>" & Val(rs2("txt2").Value & "") & "</FullValueConsdOthUnqshr>")
            Else
                nWriter.WriteLine("<FullValueConsdRecvUnqshr>0</FullValueConsdRecvUnqshr>")
                nWriter.WriteLine("<FairMrktValueUnqshr>0</FairMrktValueUnqshr>")
                nWriter.WriteLine("<FullValueConsdSec50CA>0</FullValueConsdSec50CA>")
                nWriter.WriteLine("<FullValueConsdOthUnqshr>0</FullValueConsdOthUnqshr>")
            End If
            rs2.Close()
        End If
        ' In VB, arithmetic binds tighter than &, so Val(...) - ee is computed before the text is
        ' joined. For example, fig_607 of 500000 with ee of 20000 writes 480000.
        nWriter.WriteLine("<FullConsideration>" & Val(CgField(rs1, "fig_607") & "") - ee & "</FullConsideration>")
        nWriter.WriteLine("<DeductSec48>")
        nWriter.WriteLine("<AquisitCost>" & Val(CgField(rs1, "fig_609") & "") & "</AquisitCost>")
        nWriter.WriteLine("<ImproveCost>" & Val(CgField(rs1, "fig_610") & "") & "</ImproveCost>")
        nWriter.WriteLine("<ExpOnTrans>" & Val(CgField(rs1, "fig_611") & "") & "</ExpOnTrans>")
        nWriter.WriteLine("<TotalDedn>" & Val(CgField(rs1, "fig_biv") & "") & "</TotalDedn>")
        nWriter.WriteLine("</DeductSec48>")
        ' The same subtraction applies to the balance: fig_616 of 150000 with ee of 20000 writes
        ' 130000.
        nWriter.WriteLine("<BalanceCG>" & Val(CgField(rs1, "fig_616") & "") - ee & "</BalanceCG>")
        nWriter.WriteLine("<LossSec94of7Or94of8>" & Val(CgField(rs1, "fig_947") & "") & "</LossSec94of7Or94of8>")
        ' fig_643 is written here as DeemedSTCGDeprAsset from 2016 onward, or later as
        ' DeemedStcgOnAssets before 2016. The same figure therefore appears in exactly one
        ' position, depending on the year.
        If Val(Mid(GlYear, 1, 4)) >= 2016 Then
            nWriter.WriteLine("<DeemedSTCGDeprAsset>" & Val(CgField(rs1, "fig_643") & "") & "</DeemedSTCGDeprAsset>")
        End If

        nWriter.WriteLine("<ExemptionOrDednUs54>")
        ' FillExDet is called with selector 6 and fills the exemption list of SaleOnOtherAssets,
        ' in the same way as selector 1 did for land and buildings.
        FillExDet(6, nWriter)
        nWriter.WriteLine("<ExemptionGrandTotal>" & Val(CgField(rs1, "fig_3250") & "") & "</ExemptionGrandTotal>")
        nWriter.WriteLine("</ExemptionOrDednUs54>")
        ' CapgainonAssets is written reduced by ee, but the next accumulation into p_stcg adds the
        ' unreduced fig_2f.
        nWriter.WriteLine("<CapgainonAssets>" & Val(CgField(rs1, "fig_2f") & "") - ee & "</CapgainonAssets>")
        nWriter.WriteLine("</SaleOnOtherAssets>")
        p_stcg = p_stcg + Val(CgField(rs1, "fig_2f") & "")
        ' Before 2015 only a zero deemed amount is supported. The zero case writes an
        ' AmtDeemedCGSec54Dtls block with total 0. A nonzero fig_3255 shows a message box, and End
        ' then stops the whole program, so nothing after this point is written.
        If Val(Mid(GlYear, 1, 4)) < 2015 Then

            If Val(CgField(rs1, "fig_3255") & "") = 0 Then


                nWriter.WriteLine("<AmtDeemedCGSec54Dtls>")
                nWriter.WriteLine("<ExemptionOrDednUs54>")
                nWriter.WriteLine("<ExemptionGrandTotal>" & Val(CgField(rs1, "fig_3255") & "") & "</ExemptionGrandTotal>")
                nWriter.WriteLine("</ExemptionOrDednUs54>")
                nWriter.WriteLine("</AmtDeemedCGSec54Dtls>")

            Else
                MsgBox("Please contact JALRIVIA for Deemed gain u/s 54")
                End
            End If
        Else
            ' This first query only checks whether any S_2015_DEEM row exists. The rows are then
            ' read again in two filtered groups. When none exist, rs2 stays open until the Close
            ' after this branch; in the other path, that same Close shuts the 54B query.
            rs2.Open("select * from efile where code = '" & sqlCode & "' and type = 'S_2015_DEEM' order by num1", con, 3, 3)

            If rs2.RecordCount > 0 Then
                rs2.Close()


                ' Rows whose section is not 54B are listed in num1 order, each as its own
                ' UnutilizedCgPrvYrDtls element.
                rs2.Open("select * from efile where txt2<>'54B' and code = '" & sqlCode & "' and type = 'S_2015_DEEM' order by num1", con, 3, 3)
                ' The flag is Y whenever any S_2015_DEEM row exists, even if all of them are 54B
                ' rows and so the UnutilizedCg list below stays empty.
                nWriter.WriteLine("<UnutilizedStcgFlag>Y</UnutilizedStcgFlag>")
                If rs2.RecordCount > 0 Then
                    rs2.MoveFirst()
                    nWriter.WriteLine("<UnutilizedCg>")
                    Do Until rs2.EOF
                        nWriter.WriteLine("<UnutilizedCgPrvYrDtls>")
                        nWriter.WriteLine("<PrvYrInWhichAsstTrnsfrd>" & rs2("txt1").Value & "" & "</PrvYrInWhichAsstTrnsfrd>")
                        nWriter.WriteLine("<SectionClmd>" & rs2("txt2").Value & "" & "</SectionClmd>")
                        ' Only the first four characters of txt3 are kept, so "2016-17" is written
                        ' as 2016. The other columns are written as stored, without Val, so a Null
                        ' becomes an empty element.
                        nWriter.WriteLine("<YrInWhichAssetAcq>" & Mid(rs2("txt3").Value & "", 1, 4) & "</YrInWhichAssetAcq>")
                        nWriter.WriteLine("<AmtUtilized>" & rs2("num2").Value & "" & "</AmtUtilized>")
                        nWriter.WriteLine("<AmtUnutilized>" & rs2("num3").Value & "" & "</AmtUnutilized>")
                        nWriter.WriteLine("</UnutilizedCgPrvYrDtls>")
                        rs2.MoveNext()
                    Loop

                    nWriter.WriteLine("</UnutilizedCg>")
                End If
                rs2.Close()
                ' For 54B, only the first row in num1 order is written. UnutilizedCgConst holds a
                ' single detail element even when more rows match.
                rs2.Open("select * from efile where txt2='54B' and code = '" & sqlCode & "' and type = 'S_2015_DEEM' order by num1", con, 3, 3)
                If rs2.RecordCount > 0 Then
                    rs2.MoveFirst()
                    nWriter.WriteLine("<UnutilizedCgConst>")
                    nWriter.WriteLine("<UnutilizedCgPrvYrDtlsConst>")
                    nWriter.WriteLine("<PrvYrInWhichAsstTrnsfrd>" & rs2("txt1").Value & "" & "</PrvYrInWhichAsstTrnsfrd>")
                    nWriter.WriteLine("<SectionClmd>" & rs2("txt2").Value & "" & "</SectionClmd>")

                    nWriter.WriteLine("<YrInWhichAssetAcq>" & Mid(rs2("txt3").Value & "", 1, 4) & "</YrInWhichAssetAcq>")
                    nWriter.WriteLine("<AmtUtilized>" & rs2("num2").Value & "" & "</AmtUtilized>")
                    nWriter.WriteLine("<AmtUnutilized>" & rs2("num3").Value & "" & "</AmtUnutilized>")
                    nWriter.WriteLine("</UnutilizedCgPrvYrDtlsConst>")
                    nWriter.WriteLine("</UnutilizedCgConst>")
                End If
            Else
                ' The N flag is written only when the client has no S_2015_DEEM rows at all.
                nWriter.WriteLine("<UnutilizedStcgFlag>N</UnutilizedStcgFlag>")
            End If
            rs2.Close()
            ' A nonzero fig_3255 is written here, after which execution reaches the
            ' message-and-End branch below. rs1 has a current row at this point, since CgField
            ' returns 0 at EOF.
            If Val(CgField(rs1, "fig_3255") & "") <> 0 Then
                nWriter.WriteLine("<AmtDeemedStcg>" & Val(rs1("fig_3255").Value & "") & "</AmtDeemedStcg>")
            End If
            ' TotalAmtDeemedStcg is fig_3255 plus ee. With fig_3255 of 0 and ee of 20000, it
            ' writes 20000, which is the amount taken out of SaleOnOtherAssets above.
            nWriter.WriteLine("<TotalAmtDeemedStcg>" & Val(CgField(rs1, "fig_3255") & "") + ee & "</TotalAmtDeemedStcg>")

            ' The pass-through and DTAA figures are fixed zeros. TotalAmtNotTaxUsDTAAStcg exists
            ' only from 2018.
            nWriter.WriteLine("<PassThrIncNatureSTCG>0</PassThrIncNatureSTCG>")
            nWriter.WriteLine("<PassThrIncNatureSTCG15Per>0</PassThrIncNatureSTCG15Per>")
            nWriter.WriteLine("<PassThrIncNatureSTCG30Per>0</PassThrIncNatureSTCG30Per>")
            nWriter.WriteLine("<PassThrIncNatureSTCGAppRate>0</PassThrIncNatureSTCGAppRate>")
            If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                nWriter.WriteLine("<TotalAmtNotTaxUsDTAAStcg>0</TotalAmtNotTaxUsDTAAStcg>")
            End If
            nWriter.WriteLine("<TotalAmtTaxUsDTAAStcg>0</TotalAmtTaxUsDTAAStcg>")

            If Val(CgField(rs1, "fig_3255") & "") = 0 Then

                ' From 2018 onward, the zero AmtDeemedCGSec54Dtls block is left out.
                If Val(Mid(GlYear, 1, 4)) < 2018 Then
                    nWriter.WriteLine("<AmtDeemedCGSec54Dtls>")
                    nWriter.WriteLine("<ExemptionOrDednUs54>")
                    nWriter.WriteLine("<ExemptionGrandTotal>" & Val(CgField(rs1, "fig_3255") & "") & "</ExemptionGrandTotal>")
                    nWriter.WriteLine("</ExemptionOrDednUs54>")
                    nWriter.WriteLine("</AmtDeemedCGSec54Dtls>")
                End If

            Else
                MsgBox("Please contact JALRIVIA for Deemed gain u/s 54")
                End
            End If

        End If
        ' Execution reaches this line only when fig_3255 is 0 or the client has no ret_cgain row,
        ' because both year branches above end the program otherwise.
        p_stcg = p_stcg + Val(CgField(rs1, "fig_3255") & "")
        If Val(Mid(GlYear, 1, 4)) < 2016 Then
            nWriter.WriteLine("<DeemedStcgOnAssets>" & Val(CgField(rs1, "fig_643") & "") & "</DeemedStcgOnAssets>")
        End If
        ' fig_643 joins p_stcg in every year, whichever of the two elements carried it.
        p_stcg = p_stcg + Val(CgField(rs1, "fig_643") & "")
        ' TotalSTCG is copied from the stored fig_3260, not computed from the amounts written
        ' above, so editing those lines does not change it.
        nWriter.WriteLine("<TotalSTCG>" & Val(CgField(rs1, "fig_3260") & "") & "</TotalSTCG>")

        rs1.Close()
        nWriter.WriteLine("</ShortTermCapGain>")
        nWriter.WriteLine("<LongTermCapGain>")
        ' The long-term land-and-building block mirrors the short-term one. It reads Cap2014_2 and
        ' uses FillExDet selector 2 and the buyer rows with new1 = 'L'.
        rs1.Open("select * from efile where code = '" & sqlCode & "' and type = 'Cap2014_2'", con, 3, 3)

        If rs1.RecordCount > 0 Then
            nWriter.WriteLine("<SaleofLandBuild>")
            nWriter.WriteLine("<SaleofLandBuildDtls>")
            nWriter.WriteLine("<FullConsideration>" & Val(rs1("num1").Value & "") & "</FullConsideration>")
            nWriter.WriteLine("<PropertyValuation>" & Val(rs1("num2").Value & "") & "</PropertyValuation>")
            nWriter.WriteLine("<FullConsideration50C>" & Val(rs1("num3").Value & "") & "</FullConsideration50C>")
            nWriter.WriteLine("<AquisitCost>" & Val(rs1("num4").Value & "") & "</AquisitCost>")
            nWriter.WriteLine("<ImproveCost>" & Val(rs1("num5").Value & "") & "</ImproveCost>")
            nWriter.WriteLine("<ExpOnTrans>" & Val(rs1("num6").Value & "") & "</ExpOnTrans>")
            nWriter.WriteLine("<TotalDedn>" & Val(rs1("num7").Value & "") & "</TotalDedn>")
            nWriter.WriteLine("<Balance>" & Val(rs1("num8").Value & "") & "</Balance>")
            nWriter.WriteLine("<ExemptionOrDednUs54>")
            FillExDet(2, nWriter)
            nWriter.WriteLine("<ExemptionGrandTotal>" & Val(rs1("num9").Value & "") & "</ExemptionGrandTotal>")
            nWriter.WriteLine("</ExemptionOrDednUs54>")
            nWriter.WriteLine("<CapgainonAssets>" & Val(rs1("num10").Value & "") & "</CapgainonAssets>")
            ' The long-term land-and-building gain goes to r_ltcg, the long-term 20% bucket.
            r_ltcg = r_ltcg + Val(rs1("num10").Value & "")

            rs2.Open("select * from efile where code = '" & sqlCode & "' and type = 'CAP_H_B' and new1 = 'L'", con, 3, 3)

            If rs2.RecordCount > 0 Then
                nWriter.WriteLine("<TrnsfImmblPrprty>")

                While Not rs2.EOF
                    nWriter.WriteLine("<TrnsfImmblPrprtyDtls>")
                    nWriter.WriteLine("<NameOfBuyer>" & System.Security.SecurityElement.Escape(rs2("txt1").Value & "") & "</NameOfBuyer>")
                    If Trim(rs2("txt2").Value & "") <> "" Then
                        nWriter.WriteLine("<PANofBuyer>" & rs2("txt2").Value & "</PANofBuyer>")
                    End If
                    nWriter.WriteLine("<PercentageShare>" & rs2("txt3").Value & "</PercentageShare>")
                    nWriter.WriteLine("<Amount>" & rs2("num1").Value & "</Amount>")
                    nWriter.WriteLine("<AddressOfProperty>" & System.Security.SecurityElement.Escape(rs2("txtmem").Value & "") & "</AddressOfProperty>")
                    nWriter.WriteLine("<PinCode>" & rs2("txt4").Value & "</PinCode>")
                    nWriter.WriteLine("</TrnsfImmblPrprtyDtls>")
                    rs2.MoveNext()
                End While

                nWriter.WriteLine("</TrnsfImmblPrprty>")
            End If
            rs2.Close()
            nWriter.WriteLine("</SaleofLandBuildDtls>")
            nWriter.WriteLine("</SaleofLandBuild>")

        End If
        rs1.Close()
        ' Slump-sale long-term values are stored in the text columns txt17 to txt20 and in date1,
        ' and Val turns each into a number. The CgField guard is not needed here because every
        ' read is inside the RecordCount test.
        rs1.Open("select * from efile where code = '" & sqlCode & "' and type = 'CG_2014_B'", con, 3, 3)

        If rs1.RecordCount > 0 Then
            nWriter.WriteLine("<SlumpSaleInLtcg>")
            nWriter.WriteLine("<FullConsideration>" & Val(rs1("txt17").Value & "") & "</FullConsideration>")
            nWriter.WriteLine("<NetWorthOfDivision>" & Val(rs1("txt18").Value & "") & "</NetWorthOfDivision>")
            nWriter.WriteLine("<SlumpBalance>" & Val(rs1("txt19").Value & "") & "</SlumpBalance>")
            ' From 2020 the exemption is written as a single DeductionUnderSec54 element instead
            ' of an ExemptionGrandTotal wrapped in ExemptionOrDednUs54. The zero-filled fallback
            ' below follows the same year switch.
            If Val(Mid(GlYear, 1, 4)) < 2020 Then

                nWriter.WriteLine("<ExemptionOrDednUs54>")
                nWriter.WriteLine("<ExemptionGrandTotal>" & Val(rs1("txt20").Value & "") & "</ExemptionGrandTotal>")
                nWriter.WriteLine("</ExemptionOrDednUs54>")
            Else
                nWriter.WriteLine("<DeductionUnderSec54>" & Val(rs1("txt20").Value & "") & "</DeductionUnderSec54>")
            End If

            nWriter.WriteLine("<CapgainonAssets>" & Val(rs1("date1").Value & "") & "</CapgainonAssets>")
            nWriter.WriteLine("</SlumpSaleInLtcg>")

            ' The slump-sale long-term gain taken from date1 is added to r_ltcg.
            r_ltcg = r_ltcg + Val(rs1("date1").Value & "")

        Else
            nWriter.WriteLine("<SlumpSaleInLtcg>")
            nWriter.WriteLine("<FullConsideration>" & CStr(0) & "</FullConsideration>")
            nWriter.WriteLine("<NetWorthOfDivision>" & CStr(0) & "</NetWorthOfDivision>")
            nWriter.WriteLine("<SlumpBalance>" & CStr(0) & "</SlumpBalance>")
            If Val(Mid(GlYear, 1, 4)) < 2020 Then
                nWriter.WriteLine("<ExemptionOrDednUs54>")
                nWriter.WriteLine("<ExemptionGrandTotal>" & CStr(0) & "</ExemptionGrandTotal>")
                nWriter.WriteLine("</ExemptionOrDednUs54>")
            Else
                nWriter.WriteLine("<DeductionUnderSec54>" & CStr(0) & "</DeductionUnderSec54>")
            End If

            nWriter.WriteLine("<CapgainonAssets>" & CStr(0) & "</CapgainonAssets>")
            nWriter.WriteLine("</SlumpSaleInLtcg>")
        End If
        rs1.Close()
        ' For bonds and debentures, DeductionUnderSec54 and CapgainonAssets are written only
        ' before 2020, but num8 is added to r_ltcg in every year. The element is left out when no
        ' Cap2014_3 row exists.
        rs1.Open("select * from efile where code = '" & sqlCode & "' and type = 'Cap2014_3'", con, 3, 3)

        If rs1.RecordCount > 0 Then
            nWriter.WriteLine("<SaleofBondsDebntr>")
            nWriter.WriteLine("<FullConsideration>" & Val(rs1("num1").Value & "") & "</FullConsideration>")
            nWriter.WriteLine("<DeductSec48>")
            nWriter.WriteLine("<AquisitCost>" & Val(rs1("num2").Value & "") & "</AquisitCost>")
            nWriter.WriteLine("<ImproveCost>" & Val(rs1("num3").Value & "") & "</ImproveCost>")
            nWriter.WriteLine("<ExpOnTrans>" & Val(rs1("num4").Value & "") & "</ExpOnTrans>")
            nWriter.WriteLine("<TotalDedn>" & Val(rs1("num5").Value & "") & "</TotalDedn>")
            nWriter.WriteLine("</DeductSec48>")
            nWriter.WriteLine("<BalanceCG>" & Val(rs1("num6").Value & "") & "</BalanceCG>")
            If Val(Mid(GlYear, 1, 4)) < 2020 Then
                nWriter.WriteLine("<DeductionUnderSec54>" & Val(rs1("num7").Value & "") & "</DeductionUnderSec54>")
                nWriter.WriteLine("<CapgainonAssets>" & Val(rs1("num8").Value & "") & "</CapgainonAssets>")
            End If

            r_ltcg = r_ltcg + Val(rs1("num8").Value & "")
            nWriter.WriteLine("</SaleofBondsDebntr>")
        End If
        rs1.Close()
        ' The OLDCAP1 row fills the Proviso112Applicable block. Only acquisition cost counts as a
        ' deduction, so TotalDedn repeats txt2 while improvement and transfer costs are fixed at
        ' 0.
        rs2.Open("select * from efile where code = '" & sqlCode & "' and type = 'OLDCAP1'", con, 3, 3)

        If rs2.RecordCount > 0 Then
            nWriter.WriteLine("<Proviso112Applicable>")

            ' The section code is a fixed literal in both branches.
            nWriter.WriteLine("<Proviso112SectionCode>22</Proviso112SectionCode>")
            nWriter.WriteLine("<Proviso112Applicabledtls>")
            nWriter.WriteLine("<FullConsideration>" & Val(rs2("txt1").Value & "") & "</FullConsideration>")
            nWriter.WriteLine("<DeductSec48>")
            nWriter.WriteLine("<AquisitCost>" & Val(rs2("txt2").Value & "") & "</AquisitCost>")
            nWriter.WriteLine("<ImproveCost>0</ImproveCost>")
            nWriter.WriteLine("<ExpOnTrans>0</ExpOnTrans>")
            nWriter.WriteLine("<TotalDedn>" & Val(rs2("txt2").Value & "") & "</TotalDedn>")
            nWriter.WriteLine("</DeductSec48>")
            ' The balance is computed here rather than read from storage: txt1 of 300000 and txt2
            ' of 120000 write 180000.
            nWriter.WriteLine("<BalanceCG>" & Val(rs2("txt1").Value & "") - Val(rs2("txt2").Value & "") & "</BalanceCG>")
            If Val(Mid(GlYear, 1, 4)) < 2020 Then
                nWriter.WriteLine("<DeductionUs54F>" & Val(rs2("txt3").Value & "") & "</DeductionUs54F>")
                nWriter.WriteLine("<CapgainonAssets>" & Val(rs2("txt4").Value & "") & "</CapgainonAssets>")

            End If


            nWriter.WriteLine("</Proviso112Applicabledtls>")
            nWriter.WriteLine("</Proviso112Applicable>")

            ' c keeps txt4 in every year, including from 2020 onward when CapgainonAssets is no
            ' longer written inside this block.
            c = Val(rs2("txt4").Value & "")
        Else
            ' The zero-filled block keeps the element present when no OLDCAP1 row exists, and c
            ' stays 0.
            nWriter.WriteLine("<Proviso112Applicable>")
            nWriter.WriteLine("<Proviso112SectionCode>22</Proviso112SectionCode>")
            nWriter.WriteLine("<Proviso112Applicabledtls>")
            nWriter.WriteLine("<FullConsideration>" & CStr(0) & "</FullConsideration>")

            nWriter.WriteLine("<DeductSec48>")
            nWriter.WriteLine("<AquisitCost>" & CStr(0) & "</AquisitCost>")
            nWriter.WriteLine("<ImproveCost>" & CStr(0) & "</ImproveCost>")
            nWriter.WriteLine("<ExpOnTrans>" & CStr(0) & "</ExpOnTrans>")
            nWriter.WriteLine("<TotalDedn>" & CStr(0) & "</TotalDedn>")
            nWriter.WriteLine("</DeductSec48>")
            nWriter.WriteLine("<BalanceCG>" & CStr(0) & "</BalanceCG>")
            If Val(Mid(GlYear, 1, 4)) < 2020 Then
                nWriter.WriteLine("<DeductionUs54F>" & CStr(0) & "</DeductionUs54F>")
                nWriter.WriteLine("<CapgainonAssets>" & CStr(0) & "</CapgainonAssets>")
            End If

            nWriter.WriteLine("</Proviso112Applicabledtls>")
            nWriter.WriteLine("</Proviso112Applicable>")
        End If

        rs2.Close()
        ' SaleOfEquityShareUs112A is left out when ret_cgain has no row. From 2020 only
        ' CapgainonAssets is written inside it; the detailed deduction structure appears only for
        ' earlier years.
        rs1.Open("select * from ret_cgain where code = '" & sqlCode & "'", con, 3, 3)
        If rs1.RecordCount > 0 Then
            nWriter.WriteLine("<SaleOfEquityShareUs112A>")
            If Val(Mid(GlYear, 1, 4)) < 2020 Then
                nWriter.WriteLine("<FullConsideration>" & Val(rs1("fig_3355").Value & "") & "</FullConsideration>")
                nWriter.WriteLine("<DeductSec48Sec112A>")
                nWriter.WriteLine("<CostOfAquisitionWoInd>" & Val(rs1("fig_bi").Value & "") & "</CostOfAquisitionWoInd>")
                ' An N_2019_Sha row, when present, supplies the acquisition-cost breakdown.
                ' Otherwise fig_bi fills all four values, as in the Else below.
                rs2.Open("select * from efile  where code  = '" & sqlCode & "' and  type = 'N_2019_Sha'", con, 3, 3)
                If rs2.RecordCount > 0 Then
                    rs2.MoveFirst()
                    nWriter.WriteLine("<AquisitCost>" & Val(rs2("txt1").Value & "") & "</AquisitCost>")
                    ' LTCAAcquiredBf takes the lower of txt2 and txt3. With txt2 of 150000 and
                    ' txt3 of 120000, it writes 120000. On a tie the Else branch writes txt3,
                    ' which is the same number.
                    If Val(rs2("txt2").Value & "") < Val(rs2("txt3").Value & "") Then
                        nWriter.WriteLine("<LTCAAcquiredBf>" & Val(rs2("txt2").Value & "") & "</LTCAAcquiredBf>")
                    Else
                        nWriter.WriteLine("<LTCAAcquiredBf>" & Val(rs2("txt3").Value & "") & "</LTCAAcquiredBf>")
                    End If
                    nWriter.WriteLine("<FairMarketValue>" & Val(rs2("txt2").Value & "") & "</FairMarketValue>")
                    nWriter.WriteLine("<FullValueConsdrtn>" & Val(rs2("txt3").Value & "") & "</FullValueConsdrtn>")

                Else

                    nWriter.WriteLine("<AquisitCost>" & Val(rs1("fig_bi").Value & "") & "</AquisitCost>")
                    nWriter.WriteLine("<LTCAAcquiredBf>" & Val(rs1("fig_bi").Value & "") & "</LTCAAcquiredBf>")
                    nWriter.WriteLine("<FairMarketValue>" & Val(rs1("fig_bi").Value & "") & "</FairMarketValue>")
                    nWriter.WriteLine("<FullValueConsdrtn>" & Val(rs1("fig_bi").Value & "") & "</FullValueConsdrtn>")

                End If
                rs2.Close()

                nWriter.WriteLine("<ImproveCost>" & Val(rs1("fig_bii").Value & "") & "</ImproveCost>")
                nWriter.WriteLine("<ExpOnTrans>" & Val(rs1("fig_biii").Value & "") & "</ExpOnTrans>")
                nWriter.WriteLine("<TotalDedn>" & Val(rs1("fig_3360").Value & "") & "</TotalDedn>")
                nWriter.WriteLine("</DeductSec48Sec112A>")
                nWriter.WriteLine("<BalanceCG>" & Val(rs1("fig_3365").Value & "") & "</BalanceCG>")
                nWriter.WriteLine("<DeductionUnderSec54>" & Val(rs1("fig_3d").Value & "") & "</DeductionUnderSec54>")
            End If
            nWriter.WriteLine("<CapgainonAssets>" & Val(rs1("fig_3e").Value & "") & "</CapgainonAssets>")
            ' q_ltcg, the long-term 10% bucket, is fed only by fig_3e.
            q_ltcg = q_ltcg + Val(rs1("fig_3e").Value & "")
            nWriter.WriteLine("</SaleOfEquityShareUs112A>")
        End If
        rs1.Close()
        ' The NRI proviso and NRI 112A blocks are fixed zeros, and only the set of child elements
        ' varies by year. The listed and unlisted pair appears only before 2015, and the detailed
        ' 112A children only before 2020.
        nWriter.WriteLine("<NRIProvisoSec48>")
        If Val(Mid(GlYear, 1, 4)) < 2020 Then
            nWriter.WriteLine("<LTCGWithoutBenefit>0</LTCGWithoutBenefit>")
            nWriter.WriteLine("<DeductionUnderSec54>0</DeductionUnderSec54>")
        End If
        nWriter.WriteLine("<BalanceCG>0</BalanceCG>")
        If Val(Mid(GlYear, 1, 4)) < 2015 Then
            nWriter.WriteLine("<LTCGOnListedSecurity>0</LTCGOnListedSecurity>")
            nWriter.WriteLine("<LTCGOnUnlistedSecurity>0</LTCGOnUnlistedSecurity>")
        End If
        nWriter.WriteLine("</NRIProvisoSec48>")

        nWriter.WriteLine("<NRISaleOfEquityShareUs112A>")
        If Val(Mid(GlYear, 1, 4)) < 2020 Then
            nWriter.WriteLine("<FullConsideration>0</FullConsideration>")
            nWriter.WriteLine("<DeductSec48Sec112A>")
            nWriter.WriteLine("<CostOfAquisitionWoInd>0</CostOfAquisitionWoInd>")
            nWriter.WriteLine("<AquisitCost>0</AquisitCost>")
            nWriter.WriteLine("<LTCAAcquiredBf>0</LTCAAcquiredBf>")
            nWriter.WriteLine("<FairMarketValue>0</FairMarketValue>")
            nWriter.WriteLine("<FullValueConsdrtn>0</FullValueConsdrtn>")
            nWriter.WriteLine("<ImproveCost>0</ImproveCost>")
            nWriter.WriteLine("<ExpOnTrans>0</ExpOnTrans>")
            nWriter.WriteLine("<TotalDedn>0</TotalDedn>")
            nWriter.WriteLine("</DeductSec48Sec112A>")
            nWriter.WriteLine("<BalanceCG>0</BalanceCG>")
            nWriter.WriteLine("<DeductionUnderSec54>0</DeductionUnderSec54>")

        End If
        nWriter.WriteLine("<CapgainonAssets>0</CapgainonAssets>")
        nWriter.WriteLine("</NRISaleOfEquityShareUs112A>")

        ' ret_cgain is reopened and stays open until after IncChargeableHeadCapGain. The lines
        ' after End If use CgField because this recordset may be empty.
        rs1.Open("select * from ret_cgain where code = '" & sqlCode & "'", con, 3, 3)
        If rs1.RecordCount > 0 Then
            nWriter.WriteLine("<SaleofAssetNA>")
            If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                ' The long-term unquoted-share fields read txt3 and txt4 of the same SHR_OTH row
                ' whose txt1 and txt2 filled the short-term side.
                rs2.Open("select * from efile  where code  = '" & sqlCode & "' and  type  = 'SHR_OTH'", con, 3, 3)
                If rs2.RecordCount > 0 Then
                    nWriter.WriteLine("<FullValueConsdRecvUnqshr>" & Val(rs2("txt3").Value & "") & "</FullValueConsdRecvUnqshr>")
                    nWriter.WriteLine("<FairMrktValueUnqshr>" & Val(rs2("txt3").Value & "") & "</FairMrktValueUnqshr>")
                    nWriter.WriteLine("<FullValueConsdSec50CA>" & Val(rs2("txt3").Value & "") & "</FullValueConsdSec50CA>")
                    nWriter.WriteLine("<FullValueConsdOthUnqshr>" & Val(rs2("txt4").Value & "") & "</FullValueConsdOthUnqshr>")
                Else
                    nWriter.WriteLine("<FullValueConsdRecvUnqshr>0</FullValueConsdRecvUnqshr>")
                    nWriter.WriteLine("<FairMrktValueUnqshr>0</FairMrktValueUnqshr>")
                    nWriter.WriteLine("<FullValueConsdSec50CA>0</FullValueConsdSec50CA>")
                    nWriter.WriteLine("<FullValueConsdOthUnqshr>0</FullValueConsdOthUnqshr>")
                End If
                rs2.Close()
            End If
            ' This follows the SaleOnOtherAssets pattern, with B1 in place of ee: fig_657 of
            ' 800000 and B1 of 50000 write 750000.
            nWriter.WriteLine("<FullConsideration>" & Val(rs1("fig_657").Value & "") - B1 & "</FullConsideration>")
            nWriter.WriteLine("<DeductSec48>")
            nWriter.WriteLine("<AquisitCost>" & Val(rs1("fig_659").Value & "") & "</AquisitCost>")
            nWriter.WriteLine("<ImproveCost>" & Val(rs1("fig_660").Value & "") & "</ImproveCost>")
            nWriter.WriteLine("<ExpOnTrans>" & Val(rs1("fig_661").Value & "") & "</ExpOnTrans>")
            nWriter.WriteLine("<TotalDedn>" & Val(rs1("fig_2biv").Value & "") & "</TotalDedn>")
            nWriter.WriteLine("</DeductSec48>")
            nWriter.WriteLine("<BalanceCG>" & Val(rs1("fig_666").Value & "") - B1 & "</BalanceCG>")
            nWriter.WriteLine("<ExemptionOrDednUs54>")
            ' FillExDet selector 5 fills the exemption list of SaleofAssetNA.
            FillExDet(5, nWriter)
            nWriter.WriteLine("<ExemptionGrandTotal>" & Val(rs1("fig_2d").Value & "") & "</ExemptionGrandTotal>")
            nWriter.WriteLine("</ExemptionOrDednUs54>")
            nWriter.WriteLine("<CapgainonAssets>" & Val(rs1("fig_2e").Value & "") - B1 & "</CapgainonAssets>")
            ' r_ltcg takes the unreduced fig_2e, while CapgainonAssets above shows it reduced by
            ' B1.
            r_ltcg = r_ltcg + Val(rs1("fig_2e").Value & "")
            nWriter.WriteLine("</SaleofAssetNA>")
        End If
        ' This mirrors the short-term deemed-gain logic for L_2015_DEEM rows. Before 2015, only an
        ' exemption total from fig_3385 is written, with 0 when ret_cgain is empty.
        If Val(Mid(GlYear, 1, 4)) < 2015 Then
            nWriter.WriteLine("<ExemptionOrDednUs54>")
            nWriter.WriteLine("<ExemptionGrandTotal>" & Val(CgField(rs1, "fig_3385") & "") & "</ExemptionGrandTotal>")
            nWriter.WriteLine("</ExemptionOrDednUs54>")
        Else
            ' As on the short-term side, this query only checks whether any rows exist. When none
            ' do, rs2 stays open until the Close after the branch.
            rs2.Open("select * from efile where code = '" & sqlCode & "' and type = 'L_2015_DEEM' order by num1", con, 3, 3)

            If rs2.RecordCount > 0 Then
                rs2.Close()

                nWriter.WriteLine("<UnutilizedLtcgFlag>Y</UnutilizedLtcgFlag>")
                rs2.Open("select * from efile where txt2<>'54B' and code = '" & sqlCode & "' and type = 'L_2015_DEEM' order by num1", con, 3, 3)
                If rs2.RecordCount > 0 Then
                    rs2.MoveFirst()
                    nWriter.WriteLine("<UnutilizedCg>")
                    Do Until rs2.EOF
                        nWriter.WriteLine("<UnutilizedCgPrvYrDtls>")
                        nWriter.WriteLine("<PrvYrInWhichAsstTrnsfrd>" & rs2("txt1").Value & "" & "</PrvYrInWhichAsstTrnsfrd>")
                        nWriter.WriteLine("<SectionClmd>" & rs2("txt2").Value & "" & "</SectionClmd>")
                        nWriter.WriteLine("<YrInWhichAssetAcq>" & Mid(rs2("txt3").Value & "", 1, 4) & "</YrInWhichAssetAcq>")

                        nWriter.WriteLine("<AmtUtilized>" & rs2("num2").Value & "" & "</AmtUtilized>")
                        nWriter.WriteLine("<AmtUnutilized>" & rs2("num3").Value & "" & "</AmtUnutilized>")
                        nWriter.WriteLine("</UnutilizedCgPrvYrDtls>")
                        rs2.MoveNext()
                    Loop

                    nWriter.WriteLine("</UnutilizedCg>")
                End If
                rs2.Close()
                ' Only the first 54B row in num1 order is written into UnutilizedCgConst.
                rs2.Open("select * from efile where txt2='54B' and code = '" & sqlCode & "' and type = 'L_2015_DEEM' order by num1", con, 3, 3)
                If rs2.RecordCount > 0 Then
                    rs2.MoveFirst()
                    nWriter.WriteLine("<UnutilizedCgConst>")
                    nWriter.WriteLine("<UnutilizedCgPrvYrDtlsConst>")
                    nWriter.WriteLine("<PrvYrInWhichAsstTrnsfrd>" & rs2("txt1").Value & "" & "</PrvYrInWhichAsstTrnsfrd>")
                    nWriter.WriteLine("<SectionClmd>" & rs2("txt2").Value & "" & "</SectionClmd>")

                    nWriter.WriteLine("<YrInWhichAssetAcq>" & Mid(rs2("txt3").Value & "", 1, 4) & "</YrInWhichAssetAcq>")
                    nWriter.WriteLine("<AmtUtilized>" & rs2("num2").Value & "" & "</AmtUtilized>")
                    nWriter.WriteLine("<AmtUnutilized>" & rs2("num3").Value & "" & "</AmtUnutilized>")
                    nWriter.WriteLine("</UnutilizedCgPrvYrDtlsConst>")
                    nWriter.WriteLine("</UnutilizedCgConst>")
                End If

            Else
                nWriter.WriteLine("<UnutilizedLtcgFlag>N</UnutilizedLtcgFlag>")
            End If
            rs2.Close()
            ' AmtDeemedLtcg is written only when nonzero. Unlike the short-term side, no message
            ' or End follows a nonzero value here.
            If Val(CgField(rs1, "fig_3385") & "") <> 0 Then
                nWriter.WriteLine("<AmtDeemedLtcg>" & Val(rs1("fig_3385").Value & "") & "</AmtDeemedLtcg>")
            End If

            ' TotalAmtDeemedLtcg is fig_3385 plus B1: 30000 and 50000 write 80000.
            nWriter.WriteLine("<TotalAmtDeemedLtcg>" & Val(CgField(rs1, "fig_3385") & "") + B1 & "</TotalAmtDeemedLtcg>")
            ' PassThrIncNatureLTCGUs112A exists only from 2020 and TotalAmtNotTaxUsDTAALtcg only
            ' from 2018. All pass-through and DTAA figures are zeros.
            nWriter.WriteLine("<PassThrIncNatureLTCG>" & CStr(0) & "</PassThrIncNatureLTCG>")
            If Val(Mid(GlYear, 1, 4)) >= 2020 Then
                nWriter.WriteLine("<PassThrIncNatureLTCGUs112A>" & CStr(0) & "</PassThrIncNatureLTCGUs112A>")
            End If

            nWriter.WriteLine("<PassThrIncNatureLTCG10Per>" & CStr(0) & "</PassThrIncNatureLTCG10Per>")
            nWriter.WriteLine("<PassThrIncNatureLTCG20Per>" & CStr(0) & "</PassThrIncNatureLTCG20Per>")
            If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                nWriter.WriteLine("<TotalAmtNotTaxUsDTAALtcg>0</TotalAmtNotTaxUsDTAALtcg>")
            End If

            nWriter.WriteLine("<TotalAmtTaxUsDTAALtcg>" & CStr(0) & "</TotalAmtTaxUsDTAALtcg>")
        End If
        ' r_ltcg takes fig_3385 in every year, and CgField gives 0 when ret_cgain has no row.
        r_ltcg = r_ltcg + Val(CgField(rs1, "fig_3385") & "")
        ' TotalLTCG and IncChargeableHeadCapGain are stored ret_cgain totals plus c. For example,
        ' fig_3390 of 400000 and c of 25000 write 425000.
        nWriter.WriteLine("<TotalLTCG>" & Val(CgField(rs1, "fig_3390") & "") + c & "</TotalLTCG>")
        nWriter.WriteLine("</LongTermCapGain>")
        nWriter.WriteLine("<IncChargeableHeadCapGain>" & Val(CgField(rs1, "fig_3400") & "") + c & "</IncChargeableHeadCapGain>")
        rs1.Close()
        ' dctotal sums num1 over every Cap2014_4 row that is read, including rows whose section
        ' matches none of the Cases below, and it is written as TotDeductClaim.
        Dim dctotal As Double
        dctotal = 0
        nWriter.WriteLine("<DeducClaimInfo>")
        ' Before 2018, each row becomes a generic DeducClaimDtls element. From 2018, rows are
        ' ordered by txt1 and routed by section code to a section-specific element.
        If Val(Mid(GlYear, 1, 4)) < 2018 Then
            rs1.Open("select * from efile where code = '" & sqlCode & "' and type = 'Cap2014_4'", con, 3, 3)
            If rs1.RecordCount > 0 Then
                rs1.MoveFirst()
                While Not rs1.EOF
                    nWriter.WriteLine("<DeducClaimDtls>")
                    ' UCase writes the section code in upper case, so a stored "54ec" is written
                    ' as 54EC.
                    nWriter.WriteLine("<DeductedSecCode>" & UCase(rs1("txt1").Value & "") & "</DeductedSecCode>")
                    nWriter.WriteLine("<AmtDeducted>" & Val(rs1("num1").Value & "") & "</AmtDeducted>")
                    nWriter.WriteLine("<CostofAsset>" & Val(rs1("num2").Value & "") & "</CostofAsset>")
                    ' The acquisition date passes through the program's date helper before
                    ' writing; the amounts go through Val, so Nulls become 0.
                    nWriter.WriteLine("<DateofAcquist>" & JalriviaDate(rs1("txt2").Value & "") & "</DateofAcquist>")
                    nWriter.WriteLine("<AmtDeposited>" & Val(rs1("num3").Value & "") & "</AmtDeposited>")
                    nWriter.WriteLine("</DeducClaimDtls>")
                    dctotal = dctotal + Val(rs1("num1").Value & "")

                    rs1.MoveNext()
                End While

            End If
            rs1.Close()
        Else
            Temp1 = ""
            rs1.Open("select * from efile where code = '" & sqlCode & "' and type = 'Cap2014_4' order by txt1", con, 3, 3)
            If rs1.RecordCount > 0 Then
                rs1.MoveFirst()
                While Not rs1.EOF
                    ' The Case comparison uses the upper-cased txt1, so "54ec" matches "54EC". A
                    ' code outside these five writes no element but still adds its num1 to
                    ' dctotal.
                    Select Case UCase(rs1("TXT1").Value & "")
                        Case "54"
                            nWriter.WriteLine("<DeducClaimDtlsUs54>")
                            nWriter.WriteLine("<DateofTransfer>" & JalriviaDate(rs1("txt4").Value & "") & "</DateofTransfer>")
                            nWriter.WriteLine("<CostofNewResHouse>" & Val(rs1("num2").Value & "") & "</CostofNewResHouse>")
                            nWriter.WriteLine("<DateofPurchase>" & JalriviaDate(rs1("txt2").Value & "") & "</DateofPurchase>")
                            nWriter.WriteLine("<AmtDeposited>" & Val(rs1("num3").Value & "") & "</AmtDeposited>")
                            nWriter.WriteLine("<AmtDeducted>" & Val(rs1("num1").Value & "") & "</AmtDeducted>")
                            nWriter.WriteLine("</DeducClaimDtlsUs54>")
                        Case "54B"
                            nWriter.WriteLine("<DeducClaimDtlsUs54B>")

                            nWriter.WriteLine("<DateofTransfer>" & JalriviaDate(rs1("txt4").Value & "") & "</DateofTransfer>")
                            nWriter.WriteLine("<CostofNewAgriLand>" & Val(rs1("num2").Value & "") & "</CostofNewAgriLand>")
                            nWriter.WriteLine("<DateofPurchase>" & JalriviaDate(rs1("txt2").Value & "") & "</DateofPurchase>")
                            nWriter.WriteLine("<AmtDeposited>" & Val(rs1("num3").Value & "") & "</AmtDeposited>")
                            nWriter.WriteLine("<AmtDeducted>" & Val(rs1("num1").Value & "") & "</AmtDeducted>")
                            nWriter.WriteLine("</DeducClaimDtlsUs54B>")
                        ' The 54EC and 54EE elements have no AmtDeposited, and they write num2 as
                        ' AmtInvested rather than as the cost of a new asset.
                        Case "54EC"
                            nWriter.WriteLine("<DeducClaimDtlsUs54EC>")
                            nWriter.WriteLine("<DateofTransfer>" & JalriviaDate(rs1("txt4").Value & "") & "</DateofTransfer>")
                            nWriter.WriteLine("<AmtInvested>" & Val(rs1("num2").Value & "") & "</AmtInvested>")
                            nWriter.WriteLine("<DateofInvestment>" & JalriviaDate(rs1("txt2").Value & "") & "</DateofInvestment>")
                            nWriter.WriteLine("<AmtDeducted>" & Val(rs1("num1").Value & "") & "</AmtDeducted>")
                            nWriter.WriteLine("</DeducClaimDtlsUs54EC>")
                        Case "54EE"
                            nWriter.WriteLine("<DeducClaimDtlsUs54EE>")
                            nWriter.WriteLine("<DateofTransfer>" & JalriviaDate(rs1("txt4").Value & "") & "</DateofTransfer>")
                            nWriter.WriteLine("<AmtInvested>" & Val(rs1("num2").Value & "") & "</AmtInvested>")
                            nWriter.WriteLine("<DateofInvestment>" & JalriviaDate(rs1("txt2").Value & "") & "</DateofInvestment>")
                            nWriter.WriteLine("<AmtDeducted>" & Val(rs1("num1").Value & "") & "</AmtDeducted>")
                            nWriter.WriteLine("</DeducClaimDtlsUs54EE>")
                        Case "54F"
                            nWriter.WriteLine("<DeducClaimDtlsUs54F>")

                            nWriter.WriteLine("<DateofTransfer>" & JalriviaDate(rs1("txt4").Value & "") & "</DateofTransfer>")
                            nWriter.WriteLine("<CostofNewResHouse>" & Val(rs1("num2").Value & "") & "</CostofNewResHouse>")
                            nWriter.WriteLine("<DateofPurchase>" & JalriviaDate(rs1("txt2").Value & "") & "</DateofPurchase>")
                            nWriter.WriteLine("<AmtDeposited>" & Val(rs1("num3").Value & "") & "</AmtDeposited>")
                            nWriter.WriteLine("<AmtDeducted>" & Val(rs1("num1").Value & "") & "</AmtDeducted>")
                            nWriter.WriteLine("</DeducClaimDtlsUs54F>")
                    End Select

                    dctotal = dctotal + Val(rs1("num1").Value & "")
                    rs1.MoveNext()
                End While

            End If
            rs1.Close()

        End If
        ' CStr renders dctotal without thousands separators, e.g. 125000 writes "125000".
        nWriter.WriteLine("<TotDeductClaim>" & CStr(dctotal) & "</TotDeductClaim>")

        nWriter.WriteLine("</DeducClaimInfo>")
        nWriter.WriteLine("<CurrYrLosses>")
        nWriter.WriteLine("<InLossSetOff>")
        nWriter.WriteLine("<TypeOfCapGain>LOSS_TO_BE_SET_OFF</TypeOfCapGain>")
        ' InLossSetOff shows each negative bucket total as a positive loss. p_stcg of -25000
        ' writes 25000, and a zero or positive total writes 0.
        nWriter.WriteLine("<StclSetoff15Per>" & IIf(n_stcg < 0, n_stcg * -1, 0) & "</StclSetoff15Per>")
        nWriter.WriteLine("<StclSetoff30Per>" & IIf(o_stcg < 0, o_stcg * -1, 0) & "</StclSetoff30Per>")
        nWriter.WriteLine("<StclSetoffAppRate>" & IIf(p_stcg < 0, p_stcg * -1, 0) & "</StclSetoffAppRate>")
        nWriter.WriteLine("<StclSetoffDTAARate>" & CStr(0) & "</StclSetoffDTAARate>")
        nWriter.WriteLine("<LtclSetOff10Per>" & IIf(q_ltcg < 0, q_ltcg * -1, 0) & "</LtclSetOff10Per>")
        nWriter.WriteLine("<LtclSetOff20Per>" & IIf(r_ltcg < 0, r_ltcg * -1, 0) & "</LtclSetOff20Per>")
        nWriter.WriteLine("<LtclSetOffDTAARate>" & CStr(0) & "</LtclSetOffDTAARate>")
        nWriter.WriteLine("</InLossSetOff>")
        ' g_a to g_e add up the set-offs taken from each loss bucket across the BCap rows: g_a is
        ' short-term 15%, g_b short-term 30%, g_c short-term applicable rate, g_d long-term 10%
        ' and g_e long-term 20%. They feed TotLossSetOff and LossRemainSetOff.
        Dim g_a As Double = 0
        Dim g_b As Double = 0
        Dim g_c As Double = 0
        Dim g_d As Double = 0
        Dim g_e As Double = 0

        nWriter.WriteLine("<InStcg15Per>")
        nWriter.WriteLine("<TypeOfCapGain>STCG_PER_15</TypeOfCapGain>")
        ' CurrYearIncome is the positive part of a bucket total. n_stcg of -5000 writes 0, and
        ' 60000 writes 60000.
        nWriter.WriteLine("<CurrYearIncome>" & IIf(n_stcg > 0, n_stcg, 0) & "</CurrYearIncome>")
        nWriter.WriteLine("<StclSetoff30Per>" & CStr(0) & "</StclSetoff30Per>")
        ' BCap2014_1 holds the set-offs against short-term 15% income, and only num3, the
        ' applicable-rate loss, applies here. With n_stcg of 60000 and num3 of 10000,
        ' CurrYrCapGain is 50000. The set-off itself is written as stored, without Val.
        rs1.Open("select * from efile where code = '" & sqlCode & "' and type = 'BCap2014_1'", con, 3, 3)
        If rs1.RecordCount > 0 Then
            nWriter.WriteLine("<StclSetoffAppRate>" & rs1("num3").Value & "</StclSetoffAppRate>")
            g_c = g_c + Val(rs1("num3").Value & "")
            nWriter.WriteLine("<StclSetoffDTAARate>" & CStr(0) & "</StclSetoffDTAARate>")
            nWriter.WriteLine("<CurrYrCapGain>" & IIf(n_stcg > 0, n_stcg, 0) - Val(rs1("num3").Value & "") & "</CurrYrCapGain>")
            ' CFIG1 to CFIG5 are not declared in this method, so they keep the net gains after it
            ' returns. CFIG1, CFIG3, CFIG4 and CFIG5 are assigned only when their set-off row
            ' exists, and otherwise keep whatever value they already held.
            CFIG1 = IIf(n_stcg > 0, n_stcg, 0) - Val(rs1("num3").Value & "")
        Else
            nWriter.WriteLine("<StclSetoffAppRate>" & CStr(0) & "</StclSetoffAppRate>")
            nWriter.WriteLine("<StclSetoffDTAARate>" & CStr(0) & "</StclSetoffDTAARate>")
            nWriter.WriteLine("<CurrYrCapGain>" & CStr(0) & "</CurrYrCapGain>")
        End If
        rs1.Close()
        nWriter.WriteLine("</InStcg15Per>")
        nWriter.WriteLine("<InStcg30Per>")
        nWriter.WriteLine("<TypeOfCapGain>STCG_PER_30</TypeOfCapGain>")
        nWriter.WriteLine("<CurrYearIncome>" & IIf(o_stcg > 0, o_stcg, 0) & "</CurrYearIncome>")
        nWriter.WriteLine("<StclSetoff15Per>" & CStr(0) & "</StclSetoff15Per>")
        nWriter.WriteLine("<StclSetoffAppRate>" & CStr(0) & "</StclSetoffAppRate>")
        nWriter.WriteLine("<StclSetoffDTAARate>" & CStr(0) & "</StclSetoffDTAARate>")
        nWriter.WriteLine("<CurrYrCapGain>" & IIf(o_stcg > 0, o_stcg, 0) & "</CurrYrCapGain>")
        ' The 30% bucket has no set-off query, so its net gain equals its income.
        CFIG2 = IIf(o_stcg > 0, o_stcg, 0)
        nWriter.WriteLine("</InStcg30Per>")
        nWriter.WriteLine("<InStcgAppRate>")
        nWriter.WriteLine("<TypeOfCapGain>STCG_PER_APP_RATE</TypeOfCapGain>")
        nWriter.WriteLine("<CurrYearIncome>" & IIf(p_stcg > 0, p_stcg, 0) & "</CurrYearIncome>")
        ' BCap2014_3 offsets applicable-rate income by num1, the short-term 15% loss. With p_stcg
        ' of 90000 and num1 of 30000, CurrYrCapGain and CFIG3 are 60000.
        rs1.Open("select * from efile where code = '" & sqlCode & "' and type = 'BCap2014_3'", con, 3, 3)

        If rs1.RecordCount > 0 Then

            nWriter.WriteLine("<StclSetoff15Per>" & rs1("num1").Value & "</StclSetoff15Per>")
            g_a = g_a + Val(rs1("num1").Value & "")
            nWriter.WriteLine("<StclSetoff30Per>" & CStr(0) & "</StclSetoff30Per>")
            nWriter.WriteLine("<StclSetoffDTAARate>" & CStr(0) & "</StclSetoffDTAARate>")
            nWriter.WriteLine("<CurrYrCapGain>" & IIf(p_stcg > 0, p_stcg, 0) - Val(rs1("num1").Value & "") & "</CurrYrCapGain>")
            CFIG3 = IIf(p_stcg > 0, p_stcg, 0) - Val(rs1("num1").Value & "")
        Else
            nWriter.WriteLine("<StclSetoff15Per>" & CStr(0) & "</StclSetoff15Per>")
            nWriter.WriteLine("<StclSetoff30Per>" & CStr(0) & "</StclSetoff30Per>")
            nWriter.WriteLine("<StclSetoffDTAARate>" & CStr(0) & "</StclSetoffDTAARate>")
            nWriter.WriteLine("<CurrYrCapGain>" & CStr(0) & "</CurrYrCapGain>")
        End If
        rs1.Close()
        nWriter.WriteLine("</InStcgAppRate>")
        nWriter.WriteLine("<InStcgDTAARate>")
        nWriter.WriteLine("<TypeOfCapGain>STCG_PER_DTAA_RATE</TypeOfCapGain>")
        nWriter.WriteLine("<CurrYearIncome>" & CStr(0) & "</CurrYearIncome>")
        nWriter.WriteLine("<StclSetoff15Per>" & CStr(0) & "</StclSetoff15Per>")
        nWriter.WriteLine("<StclSetoff30Per>" & CStr(0) & "</StclSetoff30Per>")
        nWriter.WriteLine("<StclSetoffAppRate>" & CStr(0) & "</StclSetoffAppRate>")
        nWriter.WriteLine("<CurrYrCapGain>" & CStr(0) & "</CurrYrCapGain>")
        nWriter.WriteLine("</InStcgDTAARate>")
        nWriter.WriteLine("<InLtcg10Per>")
        nWriter.WriteLine("<TypeOfCapGain>LTCG_PER_10</TypeOfCapGain>")
        ' The 10% income includes c, so q_ltcg of 100000 with c of 20000 writes 120000.
        nWriter.WriteLine("<CurrYearIncome>" & IIf(q_ltcg > 0, q_ltcg, 0) + c & "</CurrYearIncome>")
        ' BCap2014_4 reduces the 10% income by num1, num2, num3 and num5; num4 is not read for
        ' this bucket. With set-offs of 5000, 0, 10000 and 15000, CurrYrCapGain is 120000 minus
        ' 30000, giving 90000.
        rs1.Open("select * from efile where code = '" & sqlCode & "' and type = 'BCap2014_4'", con, 3, 3)
        If rs1.RecordCount > 0 Then
            nWriter.WriteLine("<StclSetoff15Per>" & rs1("num1").Value & "</StclSetoff15Per>")
            nWriter.WriteLine("<StclSetoff30Per>" & rs1("num2").Value & "</StclSetoff30Per>")
            nWriter.WriteLine("<StclSetoffAppRate>" & rs1("num3").Value & "</StclSetoffAppRate>")
            nWriter.WriteLine("<StclSetoffDTAARate>" & CStr(0) & "</StclSetoffDTAARate>")

            nWriter.WriteLine("<LtclSetOff20Per>" & rs1("num5").Value & "</LtclSetOff20Per>")
            nWriter.WriteLine("<LtclSetOffDTAARate>" & CStr(0) & "</LtclSetOffDTAARate>")
            g_a = g_a + Val(rs1("num1").Value & "")
            g_b = g_b + Val(rs1("num2").Value & "")
            g_c = g_c + Val(rs1("num3").Value & "")
            g_e = g_e + Val(rs1("num5").Value & "")
            nWriter.WriteLine("<CurrYrCapGain>" & IIf(q_ltcg > 0, q_ltcg, 0) + c - Val(rs1("num1").Value & "") - Val(rs1("num2").Value & "") - Val(rs1("num3").Value & "") - Val(rs1("num5").Value & "") & "</CurrYrCapGain>")
            ' CFIG4 uses the same subtraction but without c, so the same figures give 100000 minus
            ' 30000, which is 70000.
            CFIG4 = IIf(q_ltcg > 0, q_ltcg, 0) - Val(rs1("num1").Value & "") - Val(rs1("num2").Value & "") - Val(rs1("num3").Value & "") - Val(rs1("num5").Value & "")
        Else
            nWriter.WriteLine("<StclSetoff15Per>" & CStr(0) & "</StclSetoff15Per>")
            nWriter.WriteLine("<StclSetoff30Per>" & CStr(0) & "</StclSetoff30Per>")
            nWriter.WriteLine("<StclSetoffAppRate>" & CStr(0) & "</StclSetoffAppRate>")
            nWriter.WriteLine("<StclSetoffDTAARate>" & CStr(0) & "</StclSetoffDTAARate>")
            nWriter.WriteLine("<LtclSetOff20Per>" & CStr(0) & "</LtclSetOff20Per>")
            nWriter.WriteLine("<LtclSetOffDTAARate>" & CStr(0) & "</LtclSetOffDTAARate>")
            nWriter.WriteLine("<CurrYrCapGain>" & CStr(0) & "</CurrYrCapGain>")
        End If
        rs1.Close()
        nWriter.WriteLine("</InLtcg10Per>")
        nWriter.WriteLine("<InLtcg20Per>")
        nWriter.WriteLine("<TypeOfCapGain>LTCG_PER_20</TypeOfCapGain>")
        nWriter.WriteLine("<CurrYearIncome>" & IIf(r_ltcg > 0, r_ltcg, 0) & "</CurrYearIncome>")
        ' BCap2014_5 reduces the 20% income by num1 to num4; num5 is not read for this bucket. The
        ' amounts also feed g_a to g_d.
        rs1.Open("select * from efile where code = '" & sqlCode & "' and type = 'BCap2014_5'", con, 3, 3)

        If rs1.RecordCount > 0 Then
            nWriter.WriteLine("<StclSetoff15Per>" & rs1("num1").Value & "</StclSetoff15Per>")
            nWriter.WriteLine("<StclSetoff30Per>" & rs1("num2").Value & "</StclSetoff30Per>")
            nWriter.WriteLine("<StclSetoffAppRate>" & rs1("num3").Value & "</StclSetoffAppRate>")
            nWriter.WriteLine("<StclSetoffDTAARate>" & CStr(0) & "</StclSetoffDTAARate>")
            nWriter.WriteLine("<LtclSetOff10Per>" & rs1("num4").Value & "</LtclSetOff10Per>")
            nWriter.WriteLine("<LtclSetOffDTAARate>" & CStr(0) & "</LtclSetOffDTAARate>")
            nWriter.WriteLine("<CurrYrCapGain>" & IIf(r_ltcg > 0, r_ltcg, 0) - Val(rs1("num1").Value & "") - Val(rs1("num2").Value & "") - Val(rs1("num3").Value & "") - Val(rs1("num4").Value & "") & "</CurrYrCapGain>")
            CFIG5 = IIf(r_ltcg > 0, r_ltcg, 0) - Val(rs1("num1").Value & "") - Val(rs1("num2").Value & "") - Val(rs1("num3").Value & "") - Val(rs1("num4").Value & "")
            g_a = g_a + Val(rs1("num1").Value & "")
            g_b = g_b + Val(rs1("num2").Value & "")
            g_c = g_c + Val(rs1("num3").Value & "")
            g_d = g_d + Val(rs1("num4").Value & "")
        Else
            nWriter.WriteLine("<StclSetoff15Per>" & CStr(0) & "</StclSetoff15Per>")
            nWriter.WriteLine("<StclSetoff30Per>" & CStr(0) & "</StclSetoff30Per>")
            nWriter.WriteLine("<StclSetoffAppRate>" & CStr(0) & "</StclSetoffAppRate>")
            nWriter.WriteLine("<StclSetoffDTAARate>" & CStr(0) & "</StclSetoffDTAARate>")
            nWriter.WriteLine("<LtclSetOff10Per>" & CStr(0) & "</LtclSetOff10Per>")
            nWriter.WriteLine("<LtclSetOffDTAARate>" & CStr(0) & "</LtclSetOffDTAARate>")
            ' Without a set-off row, this bucket still writes its positive income as
            ' CurrYrCapGain, whereas the other buckets write 0 in that case.
            nWriter.WriteLine("<CurrYrCapGain>" & IIf(r_ltcg > 0, r_ltcg, 0) & "</CurrYrCapGain>")

        End If
        rs1.Close()
        nWriter.WriteLine("</InLtcg20Per>")
        nWriter.WriteLine("<InLtcgDTAARate>")

        nWriter.WriteLine("<TypeOfCapGain>LTCG_PER_DTAA_RATE</TypeOfCapGain>")
        nWriter.WriteLine("<CurrYearIncome>" & CStr(0) & "</CurrYearIncome>")
        nWriter.WriteLine("<StclSetoff15Per>" & CStr(0) & "</StclSetoff15Per>")
        nWriter.WriteLine("<StclSetoff30Per>" & CStr(0) & "</StclSetoff30Per>")
        nWriter.WriteLine("<StclSetoffAppRate>" & CStr(0) & "</StclSetoffAppRate>")
        nWriter.WriteLine("<StclSetoffDTAARate>" & CStr(0) & "</StclSetoffDTAARate>")
        nWriter.WriteLine("<LtclSetOff10Per>" & CStr(0) & "</LtclSetOff10Per>")
        nWriter.WriteLine("<LtclSetOff20Per>" & CStr(0) & "</LtclSetOff20Per>")
        nWriter.WriteLine("<CurrYrCapGain>" & CStr(0) & "</CurrYrCapGain>")
        nWriter.WriteLine("</InLtcgDTAARate>")
        nWriter.WriteLine("<TotLossSetOff>")
        nWriter.WriteLine("<TypeOfCapGain>TOT_LOSS_SET_OFF</TypeOfCapGain>")
        ' TotLossSetOff reports the summed set-offs per source bucket, gathered from BCap2014_1,
        ' 3, 4 and 5.
        nWriter.WriteLine("<StclSetoff15Per>" & g_a & "</StclSetoff15Per>")
        nWriter.WriteLine("<StclSetoff30Per>" & g_b & "</StclSetoff30Per>")
        nWriter.WriteLine("<StclSetoffAppRate>" & g_c & "</StclSetoffAppRate>")
        nWriter.WriteLine("<StclSetoffDTAARate>" & CStr(0) & "</StclSetoffDTAARate>")
        nWriter.WriteLine("<LtclSetOff10Per>" & g_d & "</LtclSetOff10Per>")
        nWriter.WriteLine("<LtclSetOff20Per>" & g_e & "</LtclSetOff20Per>")
        nWriter.WriteLine("<LtclSetOffDTAARate>" & CStr(0) & "</LtclSetOffDTAARate>")
        nWriter.WriteLine("</TotLossSetOff>")
        nWriter.WriteLine("<LossRemainSetOff>")
        nWriter.WriteLine("<TypeOfCapGain>LOSS_REMAIN_SET_OFF</TypeOfCapGain>")

        ' The remaining loss is the absolute negative total minus the set-offs taken from it.
        ' p_stcg of -40000 with g_c of 15000 writes 25000. A bucket with a gain writes 0 whatever
        ' its set-off total is.
        nWriter.WriteLine("<StclSetoff15Per>" & IIf(n_stcg < 0, (n_stcg * -1) - g_a, 0) & "</StclSetoff15Per>")
        nWriter.WriteLine("<StclSetoff30Per>" & IIf(o_stcg < 0, (o_stcg * -1) - g_b, 0) & "</StclSetoff30Per>")
        nWriter.WriteLine("<StclSetoffAppRate>" & IIf(p_stcg < 0, (p_stcg * -1) - g_c, 0) & "</StclSetoffAppRate>")
        nWriter.WriteLine("<StclSetoffDTAARate>" & CStr(0) & "</StclSetoffDTAARate>")
        nWriter.WriteLine("<LtclSetOff10Per>" & IIf(q_ltcg < 0, (q_ltcg * -1) - g_d, 0) & "</LtclSetOff10Per>")
        nWriter.WriteLine("<LtclSetOff20Per>" & IIf(r_ltcg < 0, (r_ltcg * -1) - g_e, 0) & "</LtclSetOff20Per>")
        nWriter.WriteLine("<LtclSetOffDTAARate>" & CStr(0) & "</LtclSetOffDTAARate>")

        nWriter.WriteLine("</LossRemainSetOff>")
        nWriter.WriteLine("</CurrYrLosses>")

        ' ret_cgain is read again for the accrual date ranges. CgField turns each missing value
        ' into 0, and ToString turns that into the text "0".
        rs1.Open("select * from ret_cgain where code = '" & sqlCode & "'", con, 3, 3)
        nWriter.WriteLine("<AccruOrRecOfCG>")
        nWriter.WriteLine("<ShortTermUnder15Per>")
        nWriter.WriteLine("<DateRange>")
        If Val(Mid(GlYear, 1, 4)) >= 2017 Then
            ' Upto15Of6 exists only from 2017. IIf writes the stored text when it is positive and
            ' 0 otherwise; because IIf evaluates both arguments, CgField runs for both.
            nWriter.WriteLine("<Upto15Of6>" & IIf(Val(CgField(rs1, "Fig_s1_5").ToString & "") > 0, CgField(rs1, "Fig_s1_5").ToString, 0) & "</Upto15Of6> ")
        End If

        ' The other ranges are written as stored, so a negative value appears with its sign,
        ' unlike Upto15Of6.
        nWriter.WriteLine("<Up16Of6To15Of9>" & (CgField(rs1, "Fig_s1_1")).ToString & "</Up16Of6To15Of9> ")
        nWriter.WriteLine("<Up16Of9To15Of12>" & (CgField(rs1, "Fig_s1_2")).ToString & "</Up16Of9To15Of12> ")
        nWriter.WriteLine("<Up16Of12To15Of3>" & (CgField(rs1, "Fig_s1_3")).ToString & "</Up16Of12To15Of3> ")
        nWriter.WriteLine("<Up16Of3To31Of3>" & (CgField(rs1, "Fig_s1_4")).ToString & "</Up16Of3To31Of3> ")
        nWriter.WriteLine("</DateRange>")

        nWriter.WriteLine("</ShortTermUnder15Per>")

        nWriter.WriteLine(" <ShortTermUnder30Per>")
        nWriter.WriteLine(" <DateRange>")
        ' The short-term 30% ranges are always zeros, with Upto15Of6 again gated to 2017 onward.
        If Val(Mid(GlYear, 1, 4)) >= 2017 Then
            nWriter.WriteLine("<Upto15Of6>" & 0 & "</Upto15Of6>")
        End If

        nWriter.WriteLine("<Up16Of6To15Of9>" & 0 & "</Up16Of6To15Of9>")
        nWriter.WriteLine("<Up16Of9To15Of12>" & 0 & "</Up16Of9To15Of12> ")
        nWriter.WriteLine("<Up16Of12To15Of3>" & 0 & "</Up16Of12To15Of3> ")
        nWriter.WriteLine("<Up16Of3To31Of3>" & 0 & "</Up16Of3To31Of3> ")
        nWriter.WriteLine("</DateRange>")
        nWriter.WriteLine("</ShortTermUnder30Per>")
        nWriter.WriteLine(" <ShortTermUnderAppRate>")
        nWriter.WriteLine(" <DateRange>")
        If Val(Mid(GlYear, 1, 4)) >= 2017 Then
            ' The applicable-rate Upto15Of6 follows the same positive-or-zero rule, using
            ' Fig_s1_c.
            nWriter.WriteLine("<Upto15Of6>" & IIf(Val(CgField(rs1, "Fig_s1_c").ToString & "") > 0, CgField(rs1, "Fig_s1_c").ToString, 0) & "</Upto15Of6> ")
        End If

        ' + between strings concatenates, so these lines produce the same text as the & form used
        ' above.
        nWriter.WriteLine("<Up16Of6To15Of9>" + (CgField(rs1, "Fig_s1")).ToString + "</Up16Of6To15Of9> ")
        nWriter.WriteLine("<Up16Of9To15Of12>" + (CgField(rs1, "Fig_s2")).ToString + "</Up16Of9To15Of12> ")
        nWriter.WriteLine("<Up16Of12To15Of3>" + (CgField(rs1, "Fig_s3")).ToString + "</Up16Of12To15Of3> ")
        nWriter.WriteLine("<Up16Of3To31Of3>" + (CgField(rs1, "Fig_s4")).ToString + " </Up16Of3To31Of3> ")
        nWriter.WriteLine("</DateRange>")
        nWriter.WriteLine("</ShortTermUnderAppRate>")
        nWriter.WriteLine("<ShortTermUnderDTAARate>")
        nWriter.WriteLine(" <DateRange>")
        ' The DTAA-rate ranges are fixed zeros, and here Upto15Of6 is written in every year.
        nWriter.WriteLine("<Upto15Of6>" + CStr(0) + "</Upto15Of6> ")
        nWriter.WriteLine("<Up16Of6To15Of9>" + CStr(0) + "</Up16Of6To15Of9> ")
        nWriter.WriteLine("<Up16Of9To15Of12>" + CStr(0) + "</Up16Of9To15Of12> ")
        nWriter.WriteLine("<Up16Of12To15Of3>" + CStr(0) + "</Up16Of12To15Of3> ")
        nWriter.WriteLine("<Up16Of3To31Of3>" + CStr(0) + " </Up16Of3To31Of3> ")
        nWriter.WriteLine("</DateRange>")
        nWriter.WriteLine("</ShortTermUnderDTAARate>")
        nWriter.WriteLine(" <LongTermUnder10Per>")
        nWriter.WriteLine(" <DateRange>")
        If Val(Mid(GlYear, 1, 4)) >= 2017 Then
            ' The long-term 10% ranges read the Fig_l1_ columns, with Upto15Of6 clamped to zero or
            ' above as on the short-term side.
            nWriter.WriteLine("<Upto15Of6>" & IIf(Val(CgField(rs1, "Fig_l1_5").ToString & "") > 0, CgField(rs1, "Fig_l1_5").ToString, 0) & "</Upto15Of6> ")
        End If
        nWriter.WriteLine("<Up16Of6To15Of9>" + (CgField(rs1, "Fig_l1_1")).ToString + "</Up16Of6To15Of9> ")
        nWriter.WriteLine("<Up16Of9To15Of12>" + (CgField(rs1, "Fig_l1_2")).ToString + "</Up16Of9To15Of12> ")
        nWriter.WriteLine("<Up16Of12To15Of3>" + (CgField(rs1, "Fig_l1_3")).ToString + "</Up16Of12To15Of3> ")
        nWriter.WriteLine("<Up16Of3To31Of3>" + (CgField(rs1, "Fig_l1_4")).ToString + "</Up16Of3To31Of3> ")
        nWriter.WriteLine("</DateRange>")
        nWriter.WriteLine("</LongTermUnder10Per>")
        nWriter.WriteLine(" <LongTermUnder20Per>")
        nWriter.WriteLine(" <DateRange>")
        If Val(Mid(GlYear, 1, 4)) >= 2017 Then
            ' The long-term 20% ranges read Fig_l1_c and Fig_l1 to Fig_l4, following the same
            ' pattern.
            nWriter.WriteLine("<Upto15Of6>" & IIf(Val(CgField(rs1, "Fig_l1_c").ToString & "") > 0, CgField(rs1, "Fig_l1_c").ToString, 0) & "</Upto15Of6> ")
        End If

        nWriter.WriteLine("<Up16Of6To15Of9>" + (CgField(rs1, "Fig_l1")).ToString + "</Up16Of6To15Of9> ")
        nWriter.WriteLine("<Up16Of9To15Of12>" + (CgField(rs1, "Fig_l2")).ToString + "</Up16Of9To15Of12> ")
        nWriter.WriteLine("<Up16Of12To15Of3>" + (CgField(rs1, "Fig_l3")).ToString + "</Up16Of12To15Of3> ")
        nWriter.WriteLine("<Up16Of3To31Of3>" + (CgField(rs1, "Fig_l4")).ToString + "</Up16Of3To31Of3> ")
        nWriter.WriteLine("</DateRange>")
        nWriter.WriteLine("</LongTermUnder20Per>")
        nWriter.WriteLine("<LongTermUnderDTAARate>")
        nWriter.WriteLine(" <DateRange>")
        nWriter.WriteLine("<Upto15Of6>" + CStr(0) + "</Upto15Of6> ")
        nWriter.WriteLine("<Up16Of6To15Of9>" + CStr(0) + "</Up16Of6To15Of9> ")
        nWriter.WriteLine("<Up16Of9To15Of12>" + CStr(0) + "</Up16Of9To15Of12> ")
        nWriter.WriteLine("<Up16Of12To15Of3>" + CStr(0) + "</Up16Of12To15Of3> ")
        nWriter.WriteLine("<Up16Of3To31Of3>" + CStr(0) + " </Up16Of3To31Of3> ")
        nWriter.WriteLine("</DateRange>")
        nWriter.WriteLine("</LongTermUnderDTAARate>")
        nWriter.WriteLine("</AccruOrRecOfCG>")

        nWriter.WriteLine("</ScheduleCG>")

        ' rs1 is still open from the accrual query at this point. Closing it only when its State
        ' is open lets the next Open run.
        If rs1.State = ObjectStateEnum.adStateOpen Then rs1.Close()

        ' LTCG112A rows carry prepared text in txtmem, written after </ScheduleCG> one row per
        ' line, trimmed and without escaping. Ordering by val(num1) sorts numerically, so "10"
        ' follows "9".
        rs1.Open("select * from efile where code = '" & sqlCode & "'  and type='LTCG112A' order by val(num1)", con, 3, 3)
        If rs1.RecordCount > 0 Then
            rs1.MoveFirst()
            While Not rs1.EOF

                nWriter.WriteLine(Trim(rs1("txtmem").Value & ""))
                rs1.MoveNext()
            End While
        End If
        rs1.Close()
        Finally
            ' Close flushes the writer's buffer and closes the FileStream it wraps, so the text
            ' reaches the file only once this runs. Being in Finally, it runs after an exception
            ' too.
            nWriter.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Returns the named field of the current row, or 0 when the recordset has no row.
    ''' </summary>
    Private Function CgField(ByVal rs As ADODB.Recordset, ByVal fieldName As String) As Object
        ' EOF is true both for an empty recordset and after the last row. Returning 0 lets
        ' callers' Val(x & "") give 0 and ToString give "0".
        If rs.EOF Then Return 0
        ' The raw field value is returned unconverted and may be DBNull; callers append "" or call
        ' ToString before using it.
        Return rs(fieldName).Value
    End Function
End Class
