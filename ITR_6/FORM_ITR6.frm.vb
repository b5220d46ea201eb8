' Writes the ScheduleCG capital-gains block of an XML return. It reads the current client code's
' rows from the efile, ret_cgain and cgain_e tables through the shared connection con, and appends
' tags to the file named by ClientPath plus "_Dup". The single method runs top to bottom:
' short-term sections, then long-term sections, income chargeable, deduction claims, current-year
' loss set-off, and finally the quarter-wise accrual table. The tag order in the file is therefore
' the order of the code. Earlier sections feed running totals by rate that the set-off part reads
' back, and that part also stores results in the shared CFIG1 to CFIG5 fields. Which tags appear
' depends on the leading year in GlYear compared with 2015, 2016 and 2018.
Imports System.IO
Imports ADODB

Partial Public Class frmITR6
    Inherits System.Windows.Forms.Form

#Region "Capital Gain 2014"
    ''' <summary>
    ''' Writes the whole ScheduleCG element in one pass using Glcode, GlYear, ClientPath and con.
    ''' The output is appended after whatever the _Dup file already holds, so any content that must
    ''' precede this schedule has to be written before this call.
    ''' </summary>
    Private Sub CapGain_2014()
        Dim fs As FileStream
        Dim RsStcg As Recordset
        ' Running totals per rate bucket, named after the 15%, 30%, applicable-rate, 10% and 20%
        ' tags they feed. In the CurrYrLosses part near the end, a negative total is reported as a
        ' loss to set off and a positive one as current-year income.
        Dim Fig15 As Double = 0
        Dim Fig30 As Double = 0
        Dim FigAR As Double = 0
        Dim Fig10 As Double = 0
        Dim Fig20 As Double = 0
        ' Sums of the L_2015_DEEM and S_2015_DEEM rows. They stay 0 before 2015. Later they are
        ' subtracted from the other-asset consideration, balance and gain figures and added back
        ' into the deemed totals.
        Dim DedLtcg As Double = 0
        Dim DedStcg As Double = 0
        Dim RsCompute1 As Recordset
        ' Client-side cursors make RecordCount a real row count, and every RecordCount > 0 test
        ' below depends on that. Each Open is matched by a Close before the same recordset is
        ' reopened, because an open ADO recordset cannot be opened again.
        RsStcg = New Recordset
        RsStcg.CursorLocation = CursorLocationEnum.adUseClient
        RsCompute1 = New Recordset
        RsCompute1.CursorLocation = CursorLocationEnum.adUseClient
        ' FileMode.Append creates the file if it is absent and otherwise adds to its end, so
        ' running this twice without clearing the file writes the block twice. Stream and writer
        ' are created before Try, so a failure here propagates with nothing to close.
        fs = New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim Sw As StreamWriter
        Sw = New StreamWriter(fs)
        Try
        Dim Path As String = ""
        ' Single quotes are doubled so the client code can sit inside the quoted SQL literals of
        ' every query below.
        Dim SqlCode As String = Replace(Trim(Glcode), "'", "''")
        ' Val(Mid(GlYear, 1, 4)) reads the first four characters as a year. A GlYear of "2016-17"
        ' gives 2016, and a non-numeric start gives 0, which falls into every "before" branch of
        ' the year tests.
        If Val(Mid(GlYear, 1, 4)) >= 2015 Then
            ' SUM always returns one row, so RecordCount is 1 even when nothing matches. In that
            ' case the sum is Null, and appending "" before Val turns it into 0. MoveLast only
            ' positions on that single row.
            RsCompute1.Open("select sum(num3) as [TTT] from efile where code = '" & SqlCode & "' and type = 'L_2015_DEEM'", con, 3, 3)
            If RsCompute1.RecordCount > 0 Then
                RsCompute1.MoveLast()
                DedLtcg = Val(RsCompute1.Fields("ttt").Value & "")
            End If
            RsCompute1.Close()
            RsCompute1.Open("select sum(num3) as [TTT] from efile where code = '" & SqlCode & "' and type = 'S_2015_DEEM'", con, 3, 3)
            If RsCompute1.RecordCount > 0 Then
                RsCompute1.MoveLast()
                DedStcg = Val(RsCompute1.Fields("ttt").Value & "")
            End If
            RsCompute1.Close()
        End If
        ' ShortTermCapGain closes after the 6A block; ScheduleCG closes at the very end of the
        ' method.
        Sw.WriteLine("<ScheduleCG>")
        Sw.WriteLine("<ShortTermCapGain>")

        '1A
        RsStcg.Open("select * from efile where code = '" & SqlCode & "' and type = 'Cap2014_1'", con, 3, 3)
        ' Only the first Cap2014_1 row is read. With no row, SaleofLandBuild is left out entirely,
        ' whereas the slump-sale element below is always written.
        If RsStcg.RecordCount > 0 Then
            Sw.WriteLine("<SaleofLandBuild>")
            Sw.WriteLine("<FullConsideration>" & Val(RsStcg.Fields("num1").Value & "") & "</FullConsideration>")
            Sw.WriteLine("<PropertyValuation>" & Val(RsStcg.Fields("num2").Value & "") & "</PropertyValuation>")
            Sw.WriteLine("<FullConsideration50C>" & Val(RsStcg.Fields("num3").Value & "") & "</FullConsideration50C>")
            Sw.WriteLine("<DeductSec48>")
            Sw.WriteLine("<AquisitCost>" & Val(RsStcg.Fields("num4").Value & "") & "</AquisitCost>")
            Sw.WriteLine("<ImproveCost>" & Val(RsStcg.Fields("num5").Value & "") & "</ImproveCost>")
            Sw.WriteLine("<ExpOnTrans>" & Val(RsStcg.Fields("num6").Value & "") & "</ExpOnTrans>")
            Sw.WriteLine("<TotalDedn>" & Val(RsStcg.Fields("num7").Value & "") & "</TotalDedn>")
            Sw.WriteLine("</DeductSec48>")
            Sw.WriteLine("<BalanceCG>" & Val(RsStcg.Fields("num8").Value & "") & "</BalanceCG>")
            Sw.WriteLine("<ExemptionOrDednUs54>")
            ' FillExDet writes the section-1 exemption detail tags into the same writer. The call
            ' must stay between the opening ExemptionOrDednUs54 tag and the grand total line.
            FillExDet(1, Sw)
            Sw.WriteLine("<ExemptionGrandTotal>" & Val(RsStcg.Fields("num9").Value & "") & "</ExemptionGrandTotal>")
            Sw.WriteLine("</ExemptionOrDednUs54>")
            Sw.WriteLine("<CapgainonAssets>" & Val(RsStcg.Fields("num10").Value & "") & "</CapgainonAssets>")
            ' The land/building short-term gain counts toward the applicable-rate bucket.
            FigAR = FigAR + Val(RsStcg.Fields("num10").Value & "")
            Sw.WriteLine("</SaleofLandBuild>")
        End If
        RsStcg.Close()
        '1B
        RsStcg.Open("select * from efile where code = '" & SqlCode & "' and type = 'CG_2014_A'", con, 3, 3)
        If RsStcg.RecordCount > 0 Then
            Sw.WriteLine("<SlumpSaleInStcg>")
            Sw.WriteLine("<FullConsideration>" & Val(RsStcg.Fields("txt17").Value & "") & "</FullConsideration>")
            Sw.WriteLine("<NetWorthOfDivision>" & Val(RsStcg.Fields("txt18").Value & "") & "</NetWorthOfDivision>")
            Sw.WriteLine("<CapgainonAssets>" & Val(RsStcg.Fields("txt19").Value & "") & "</CapgainonAssets>")
            Sw.WriteLine("</SlumpSaleInStcg>")
            FigAR = FigAR + Val(RsStcg.Fields("txt19").Value & "")
        Else
            ' With no CG_2014_A row, the element is still written, holding zeros.
            Sw.WriteLine("<SlumpSaleInStcg>")
            Sw.WriteLine("<FullConsideration>" & 0 & "</FullConsideration>")
            Sw.WriteLine("<NetWorthOfDivision>" & 0 & "</NetWorthOfDivision>")
            Sw.WriteLine("<CapgainonAssets>" & 0 & "</CapgainonAssets>")
            Sw.WriteLine("</SlumpSaleInStcg>")
        End If
        RsStcg.Close()
        '3A
        RsStcg.Open("select * from efile where code = '" & SqlCode & "' and type = 'NCAP1'", con, 3, 3)
        ' The equity block spans two efile rows. NCAP1 supplies consideration, acquisition,
        ' improvement and transfer costs. RsStcg is then switched to the NCAP2 row for the total
        ' deduction, balance, section 94 loss and resulting gain. Each row is read only from its
        ' first record.
        If RsStcg.RecordCount > 0 Then
            Sw.WriteLine("<EquityMFonSTT>")
            Sw.WriteLine("<MFSectionCode>1A</MFSectionCode>")
            Sw.WriteLine("<EquityMFonSTTDtls>")
            Sw.WriteLine("<FullConsideration>" & Val(RsStcg.Fields("txt1").Value & "") & "</FullConsideration>")
            Sw.WriteLine("<DeductSec48>")
            Sw.WriteLine("<AquisitCost>" & Val(RsStcg.Fields("txt2").Value & "") & "</AquisitCost>")
            Sw.WriteLine("<ImproveCost>" & Val(RsStcg.Fields("txt3").Value & "") & "</ImproveCost>")
            Sw.WriteLine("<ExpOnTrans>" & Val(RsStcg.Fields("num1").Value & "") & "</ExpOnTrans>")
            RsStcg.Close()
            RsStcg.Open("select * from efile where code = '" & SqlCode & "' and type = 'NCAP2'", con, 3, 3)
            Sw.WriteLine("<TotalDedn>" & Val(RsStcg.Fields("txt1").Value & "") & "</TotalDedn>")
            Sw.WriteLine("</DeductSec48>")
            Sw.WriteLine("<BalanceCG>" & Val(RsStcg.Fields("txt2").Value & "") & "</BalanceCG>")
            Sw.WriteLine("<LossSec94of7Or94of8>" & Val(RsStcg.Fields("txt3").Value & "") & "</LossSec94of7Or94of8>")
            Sw.WriteLine("<CapgainonAssets>" & Val(RsStcg.Fields("num1").Value & "") & "</CapgainonAssets>")
            ' This equity gain is the only amount added to the 15% bucket.
            Fig15 = Fig15 + Val(RsStcg.Fields("num1").Value & "")
            Sw.WriteLine("</EquityMFonSTTDtls>")
            Sw.WriteLine("</EquityMFonSTT>")
        End If
        RsStcg.Close()

        ' Both NRI elements are always written with fixed zeros. From 2018 the 115AD element also
        ' carries four unquoted-share tags, which must come before FullConsideration.
        Sw.WriteLine("<NRITransacSec48Dtl>")
        Sw.WriteLine("<NRItaxSTTPaid>0</NRItaxSTTPaid>")
        Sw.WriteLine("<NRItaxSTTNotPaid>0</NRItaxSTTNotPaid>")
        Sw.WriteLine("</NRITransacSec48Dtl>")
        Sw.WriteLine("<NRISecur115AD>")
        If Val(Mid(GlYear, 1, 4)) >= 2018 Then
            Sw.WriteLine("<FullValueConsdRecvUnqshr>0</FullValueConsdRecvUnqshr>")
            Sw.WriteLine("<FairMrktValueUnqshr>0</FairMrktValueUnqshr>")
            Sw.WriteLine("<FullValueConsdSec50CA>0</FullValueConsdSec50CA>")
            Sw.WriteLine("<FullValueConsdOthUnqshr>0</FullValueConsdOthUnqshr>")
        End If
        Sw.WriteLine("<FullConsideration>0</FullConsideration>")
        Sw.WriteLine("<DeductSec48>")
        Sw.WriteLine("<AquisitCost>0</AquisitCost>")
        Sw.WriteLine("<ImproveCost>0</ImproveCost>")
        Sw.WriteLine("<ExpOnTrans>0</ExpOnTrans>")
        Sw.WriteLine("<TotalDedn>0</TotalDedn>")
        Sw.WriteLine("</DeductSec48>")
        Sw.WriteLine("<BalanceCG>0</BalanceCG>")
        Sw.WriteLine("<LossSec94of7Or94of8>0</LossSec94of7Or94of8>")
        Sw.WriteLine("<CapgainonAssets>0</CapgainonAssets>")
        Sw.WriteLine("</NRISecur115AD>")

        ' This ret_cgain row stays open until the end of the 6A block, and its fields are read
        ' without a row-count check. A ret_cgain row for the code is therefore expected to exist.
        RsStcg.Open("select * from ret_cgain where code = '" & SqlCode & "'", con, 3, 3)
        Sw.WriteLine("<SaleOnOtherAssets>")
        If Val(Mid(GlYear, 1, 4)) >= 2018 Then
            ' From 2018 the unquoted-share values come from the SHR_OTH row: txt1 fills the first
            ' three tags and txt2 the fourth. With no SHR_OTH row, all four are 0.
            RsCompute1.Open("select * from efile  where code  = '" & SqlCode & "' and  type  = 'SHR_OTH'", con, 3, 3)
            If RsCompute1.RecordCount > 0 Then
                Sw.WriteLine("<FullValueConsdRecvUnqshr>" & Val(RsCompute1.Fields("txt1").Value & "") & "</FullValueConsdRecvUnqshr>")
                Sw.WriteLine("<FairMrktValueUnqshr>" & Val(RsCompute1.Fields("txt1").Value & "") & "</FairMrktValueUnqshr>")
                Sw.WriteLine("<FullValueConsdSec50CA>" & Val(RsCompute1.Fields("txt1").Value & "") & "</FullValueConsdSec50CA>")
                Sw.WriteLine("<FullValueConsdOthUnqshr>" & Val(RsCompute1.Fields("txt2").Value & "") & "</FullValueConsdOthUnqshr>")
            Else
                Sw.WriteLine("<FullValueConsdRecvUnqshr>0</FullValueConsdRecvUnqshr>")
                Sw.WriteLine("<FairMrktValueUnqshr>0</FairMrktValueUnqshr>")
                Sw.WriteLine("<FullValueConsdSec50CA>0</FullValueConsdSec50CA>")
                Sw.WriteLine("<FullValueConsdOthUnqshr>0</FullValueConsdOthUnqshr>")
            End If
            RsCompute1.Close()
        End If

        '6A
        Sw.WriteLine("<FullConsideration>" & Val(RsStcg.Fields("fig_607").Value & "") - DedStcg & "</FullConsideration>")
        Sw.WriteLine("<DeductSec48>")
        Sw.WriteLine("<AquisitCost>" & Val(RsStcg.Fields("fig_609").Value & "") & "</AquisitCost>")
        Sw.WriteLine("<ImproveCost>" & Val(RsStcg.Fields("fig_610").Value & "") & "</ImproveCost>")
        Sw.WriteLine("<ExpOnTrans>" & Val(RsStcg.Fields("fig_611").Value & "") & "</ExpOnTrans>")
        Sw.WriteLine("<TotalDedn>" & Val(RsStcg.Fields("fig_biv").Value & "") & "</TotalDedn>")
        Sw.WriteLine("</DeductSec48>")
        Sw.WriteLine("<BalanceCG>" & Val(RsStcg.Fields("fig_616").Value & "") - DedStcg & "</BalanceCG>")
        Sw.WriteLine("<LossSec94of7Or94of8>" & Val(RsStcg.Fields("fig_947").Value & "") & "</LossSec94of7Or94of8>")

        ' From 2016 DeemedSTCGDeprAsset sits here inside SaleOnOtherAssets. Before 2016 it is
        ' written after the deemed totals instead, so its position follows the year.
        If Val(Mid(GlYear, 1, 4)) >= 2016 Then
            Sw.WriteLine("<DeemedSTCGDeprAsset>" & Val(RsStcg.Fields("fig_643").Value & "") & "</DeemedSTCGDeprAsset>")
        End If

        Sw.WriteLine("<ExemptionOrDednUs54>")
        ' Section-6 exemption details are written before the grand total taken from fig_3250.
        FillExDet(6, Sw)
        Sw.WriteLine("<ExemptionGrandTotal>" & Val(RsStcg.Fields("fig_3250").Value & "") & "</ExemptionGrandTotal>")
        Sw.WriteLine("</ExemptionOrDednUs54>")
        ' Gain = fig_2f − DedStcg, plus fig_643 from 2018 onward. With fig_2f = 200000, DedStcg =
        ' 50000 and fig_643 = 10000, year 2018 gives 160000 and year 2017 gives 150000.
        Sw.WriteLine("<CapgainonAssets>" & Val(RsStcg.Fields("fig_2f").Value & "") - DedStcg + IIf(Val(Mid(GlYear, 1, 4)) >= 2018, Val(RsStcg.Fields("fig_643").Value & ""), 0) & "</CapgainonAssets>")
        Sw.WriteLine("</SaleOnOtherAssets>")
        ' The applicable-rate bucket adds fig_2f as stored, without subtracting DedStcg. fig_643
        ' is added to the bucket separately further down.
        FigAR = FigAR + Val(RsStcg.Fields("fig_2f").Value & "")

        ' Before 2015 only a zero deemed amount is handled: it writes an exemption block holding
        ' 0. A nonzero fig_3255 shows a message, and End terminates the program, so none of the
        ' remaining XML is written.
        If Val(Mid(GlYear, 1, 4)) < 2015 Then
            If Val(RsStcg.Fields("fig_3255").Value & "") = 0 Then
                Sw.WriteLine("<AmtDeemedCGSec54Dtls>")
                Sw.WriteLine("<ExemptionOrDednUs54>")
                Sw.WriteLine("<ExemptionGrandTotal>" & Val(RsStcg.Fields("fig_3255").Value & "") & "</ExemptionGrandTotal>")
                Sw.WriteLine("</ExemptionOrDednUs54>")
                Sw.WriteLine("</AmtDeemedCGSec54Dtls>")
            Else
                MsgBox("Please contact JALRIVIA for Deemed gain u/s 54")
                End
            End If

        Else
            ' This first query only checks whether any S_2015_DEEM rows exist, to choose the Y or
            ' N flag. The rows are then split on txt2 into the non-54B list and the 54B
            ' construction entry.
            RsCompute1.Open("select * from efile where code = '" & SqlCode & "' and type = 'S_2015_DEEM' order by num1", con, 3, 3)
            If RsCompute1.RecordCount > 0 Then
                RsCompute1.Close()
                RsCompute1.Open("select * from efile where txt2<>'54B' and code = '" & SqlCode & "' and type = 'S_2015_DEEM' order by num1", con, 3, 3)
                ' The loop covers all non-54B rows in num1 order. If every row is 54B,
                ' UnutilizedCg is still written, just with no detail entries.
                If RsCompute1.RecordCount > 0 Then RsCompute1.MoveFirst()
                Sw.WriteLine("<UnutilizedStcgFlag>Y</UnutilizedStcgFlag>")
                Sw.WriteLine("<UnutilizedCg>")
                Do While Not RsCompute1.EOF
                    Sw.WriteLine("<UnutilizedCgPrvYrDtls>")
                    ' These values are written as stored rather than through Val. Only the first
                    ' four characters of txt3 are kept as the acquisition year.
                    Sw.WriteLine("<PrvYrInWhichAsstTrnsfrd>" & RsCompute1.Fields("txt1").Value & "" & "</PrvYrInWhichAsstTrnsfrd>")
                    Sw.WriteLine("<SectionClmd>" & RsCompute1.Fields("txt2").Value & "" & "</SectionClmd>")
                    Sw.WriteLine("<YrInWhichAssetAcq>" & Mid(RsCompute1.Fields("txt3").Value & "", 1, 4) & "</YrInWhichAssetAcq>")
                    Sw.WriteLine("<AmtUtilized>" & RsCompute1.Fields("num2").Value & "" & "</AmtUtilized>")
                    Sw.WriteLine("<AmtUnutilized>" & RsCompute1.Fields("num3").Value & "" & "</AmtUnutilized>")
                    Sw.WriteLine("</UnutilizedCgPrvYrDtls>")
                    RsCompute1.MoveNext()
                Loop
                Sw.WriteLine("</UnutilizedCg>")
                RsCompute1.Close()
                ' Only the first 54B row, the one with the lowest num1, is written into
                ' UnutilizedCgConst.
                RsCompute1.Open("select * from efile where txt2='54B' and code = '" & SqlCode & "' and type = 'S_2015_DEEM' order by num1", con, 3, 3)
                If RsCompute1.RecordCount > 0 Then
                    RsCompute1.MoveFirst()
                    Sw.WriteLine("<UnutilizedCgConst>")
                    Sw.WriteLine("<UnutilizedCgPrvYrDtlsConst>")
                    Sw.WriteLine("<PrvYrInWhichAsstTrnsfrd>" & RsCompute1.Fields("txt1").Value & "" & "</PrvYrInWhichAsstTrnsfrd>")
                    Sw.WriteLine("<SectionClmd>" & RsCompute1.Fields("txt2").Value & "" & "</SectionClmd>")
                    Sw.WriteLine("<YrInWhichAssetAcq>" & Mid(RsCompute1.Fields("txt3").Value & "", 1, 4) & "</YrInWhichAssetAcq>")
                    Sw.WriteLine("<AmtUtilized>" & RsCompute1.Fields("num2").Value & "" & "</AmtUtilized>")
                    Sw.WriteLine("<AmtUnutilized>" & RsCompute1.Fields("num3").Value & "" & "</AmtUnutilized>")
                    Sw.WriteLine("</UnutilizedCgPrvYrDtlsConst>")
                    Sw.WriteLine("</UnutilizedCgConst>")
                End If
            Else
                Sw.WriteLine("<UnutilizedStcgFlag>N</UnutilizedStcgFlag>")
            End If
            ' Closes whichever query is open at this point: the existence check on the N path, or
            ' the 54B query on the Y path.
            RsCompute1.Close()
            ' AmtDeemedStcg appears only when nonzero, but the total is always written from 2015.
            ' For example, fig_3255 = 30000 and DedStcg = 50000 give a TotalAmtDeemedStcg of
            ' 80000.
            If Val(RsStcg.Fields("fig_3255").Value & "") <> 0 Then
                Sw.WriteLine("<AmtDeemedStcg>" & Val(RsStcg.Fields("fig_3255").Value & "") & "</AmtDeemedStcg>")
            End If
            Sw.WriteLine("<TotalAmtDeemedStcg>" & Val(RsStcg.Fields("fig_3255").Value & "") + DedStcg & "</TotalAmtDeemedStcg>")
            If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                Sw.WriteLine("<TotalAmtNotTaxUsDTAAStcg>0</TotalAmtNotTaxUsDTAAStcg>")
            End If
            Sw.WriteLine("<TotalAmtTaxUsDTAAStcg>0</TotalAmtTaxUsDTAAStcg>")
        End If
        ' These two additions run for every year, so the applicable-rate bucket includes the
        ' deemed amount and the depreciable-asset figure whichever branch wrote them.
        FigAR = FigAR + Val(RsStcg.Fields("fig_3255").Value & "")
        If Val(Mid(GlYear, 1, 4)) < 2016 Then
            Sw.WriteLine("<DeemedSTCGDeprAsset>" & Val(RsStcg.Fields("fig_643").Value & "") & "</DeemedSTCGDeprAsset>")
        End If
        FigAR = FigAR + Val(RsStcg.Fields("fig_643").Value & "")
        ' TotalSTCG is copied from fig_3260, not built from the bucket totals computed in this
        ' method.
        Sw.WriteLine("<TotalSTCG>" & Val(RsStcg.Fields("fig_3260").Value & "") & "</TotalSTCG>")
        'End of 6A

        RsStcg.Close()
        Sw.WriteLine("</ShortTermCapGain>")


        ' '7 Long Term
        Sw.WriteLine("<LongTermCapGain>")
        '7A
        RsStcg.Open("select * from efile where code = '" & SqlCode & "' and type = 'Cap2014_2'", con, 3, 3)
        ' Long-term land/building gains feed the 20% bucket, and FillExDet gets section 2 for
        ' their exemption details.
        If RsStcg.RecordCount > 0 Then
            Sw.WriteLine("<SaleofLandBuild>")
            Sw.WriteLine("<FullConsideration>" & Val(RsStcg.Fields("num1").Value & "") & "</FullConsideration>")
            Sw.WriteLine("<PropertyValuation>" & Val(RsStcg.Fields("num2").Value & "") & "</PropertyValuation>")
            Sw.WriteLine("<FullConsideration50C>" & Val(RsStcg.Fields("num3").Value & "") & "</FullConsideration50C>")
            Sw.WriteLine("<DeductSec48>")
            Sw.WriteLine("<AquisitCost>" & Val(RsStcg.Fields("num4").Value & "") & "</AquisitCost>")
            Sw.WriteLine("<ImproveCost>" & Val(RsStcg.Fields("num5").Value & "") & "</ImproveCost>")
            Sw.WriteLine("<ExpOnTrans>" & Val(RsStcg.Fields("num6").Value & "") & "</ExpOnTrans>")
            Sw.WriteLine("<TotalDedn>" & Val(RsStcg.Fields("num7").Value & "") & "</TotalDedn>")
            Sw.WriteLine("</DeductSec48>")
            Sw.WriteLine("<BalanceCG>" & Val(RsStcg.Fields("num8").Value & "") & "</BalanceCG>")
            Sw.WriteLine("<ExemptionOrDednUs54>")
            FillExDet(2, Sw)
            Sw.WriteLine("<ExemptionGrandTotal>" & Val(RsStcg.Fields("num9").Value & "") & "</ExemptionGrandTotal>")
            Sw.WriteLine("</ExemptionOrDednUs54>")
            Sw.WriteLine("<CapgainonAssets>" & Val(RsStcg.Fields("num10").Value & "") & "</CapgainonAssets>")
            Fig20 = Fig20 + Val(RsStcg.Fields("num10").Value & "")
            Sw.WriteLine("</SaleofLandBuild>")
        End If
        RsStcg.Close()
        '7B
        RsStcg.Open("select * from efile where code = '" & SqlCode & "' and type = 'CG_2014_B'", con, 3, 3)
        ' SlumpSaleInLtcg is written whether or not a CG_2014_B row exists: CgField gives zeros
        ' when there is none. The CapgainonAssets figure comes from the date1 column through
        ' Val.
        Sw.WriteLine("<SlumpSaleInLtcg>")
        Sw.WriteLine("<FullConsideration>" & Val(CgField(RsStcg, "txt17") & "") & "</FullConsideration>")
        Sw.WriteLine("<NetWorthOfDivision>" & Val(CgField(RsStcg, "txt18") & "") & "</NetWorthOfDivision>")
        Sw.WriteLine("<SlumpBalance>" & Val(CgField(RsStcg, "txt19") & "") & "</SlumpBalance>")
        Sw.WriteLine("<ExemptionOrDednUs54>")
        Sw.WriteLine("<ExemptionGrandTotal>" & Val(CgField(RsStcg, "txt20") & "") & "</ExemptionGrandTotal>")
        Sw.WriteLine("</ExemptionOrDednUs54>")
        Sw.WriteLine("<CapgainonAssets>" & Val(CgField(RsStcg, "date1") & "") & "</CapgainonAssets>")
        Sw.WriteLine("</SlumpSaleInLtcg>")
        RsStcg.Close()
        '7C
        RsStcg.Open("select * from efile where code = '" & SqlCode & "' and type = 'Cap2014_3'", con, 3, 3)
        ' The bonds and debentures gain also feeds the 20% bucket, with exemption details from
        ' section 3.
        If RsStcg.RecordCount > 0 Then
            Sw.WriteLine("<SaleofBondsDebntr>")
            Sw.WriteLine("<FullConsideration>" & Val(RsStcg.Fields("num1").Value & "") & "</FullConsideration>")
            Sw.WriteLine("<DeductSec48>")
            Sw.WriteLine("<AquisitCost>" & Val(RsStcg.Fields("num2").Value & "") & "</AquisitCost>")
            Sw.WriteLine("<ImproveCost>" & Val(RsStcg.Fields("num3").Value & "") & "</ImproveCost>")
            Sw.WriteLine("<ExpOnTrans>" & Val(RsStcg.Fields("num4").Value & "") & "</ExpOnTrans>")
            Sw.WriteLine("<TotalDedn>" & Val(RsStcg.Fields("num5").Value & "") & "</TotalDedn>")
            Sw.WriteLine("</DeductSec48>")
            Sw.WriteLine("<BalanceCG>" & Val(RsStcg.Fields("num6").Value & "") & "</BalanceCG>")
            Sw.WriteLine("<ExemptionOrDednUs54>")
            FillExDet(3, Sw)
            Sw.WriteLine("<ExemptionGrandTotal>" & Val(RsStcg.Fields("num7").Value & "") & "</ExemptionGrandTotal>")
            Sw.WriteLine("</ExemptionOrDednUs54>")
            Sw.WriteLine("<CapgainonAssets>" & Val(RsStcg.Fields("num8").Value & "") & "</CapgainonAssets>")
            Fig20 = Fig20 + Val(RsStcg.Fields("num8").Value & "")
            Sw.WriteLine("</SaleofBondsDebntr>")
        End If
        RsStcg.Close()
        ' The proviso-112 figures come from ret_cgain and are the only amounts added to the 10%
        ' bucket. The section code 22 is fixed.
        RsStcg.Open("select * from ret_cgain where code = '" & SqlCode & "'", con, 3, 3)
        If RsStcg.RecordCount > 0 Then
            Sw.WriteLine("<Proviso112Applicable>")
            Sw.WriteLine("<Proviso112SectionCode>22</Proviso112SectionCode>")
            Sw.WriteLine("<Proviso112Applicabledtls>")
            Sw.WriteLine("<FullConsideration>" & Val(RsStcg.Fields("fig_3355").Value & "") & "</FullConsideration>")
            Sw.WriteLine("<DeductSec48>")
            Sw.WriteLine("<AquisitCost>" & Val(RsStcg.Fields("fig_bi").Value & "") & "</AquisitCost>")
            Sw.WriteLine("<ImproveCost>" & Val(RsStcg.Fields("fig_bii").Value & "") & "</ImproveCost>")
            Sw.WriteLine("<ExpOnTrans>" & Val(RsStcg.Fields("fig_biii").Value & "") & "</ExpOnTrans>")
            Sw.WriteLine("<TotalDedn>" & Val(RsStcg.Fields("fig_3360").Value & "") & "</TotalDedn>")
            Sw.WriteLine("</DeductSec48>")
            Sw.WriteLine("<BalanceCG>" & Val(RsStcg.Fields("fig_3365").Value & "") & "</BalanceCG>")
            Sw.WriteLine("<ExemptionOrDednUs54>")
            ' Section 4 exemption details belong to the proviso-112 element; section 5 is used for
            ' the other-asset element further on.
            FillExDet(4, Sw)
            Sw.WriteLine("<ExemptionGrandTotal>" & Val(RsStcg.Fields("fig_3d").Value & "") & "</ExemptionGrandTotal>")
            Sw.WriteLine("</ExemptionOrDednUs54>")
            Sw.WriteLine("<CapgainonAssets>" & Val(RsStcg.Fields("fig_3e").Value & "") & "</CapgainonAssets>")
            Fig10 = Fig10 + Val(RsStcg.Fields("fig_3e").Value & "")
            Sw.WriteLine("</Proviso112Applicabledtls>")
            Sw.WriteLine("</Proviso112Applicable>")
        End If
        RsStcg.Close()

        '<NRIProvisoSec48>
        Sw.WriteLine("<NRIProvisoSec48>")
        ' The NRI proviso element is all zeros. Before 2015 it also carries the listed and
        ' unlisted security lines.
        Sw.WriteLine("<LTCGWithoutBenefit>0</LTCGWithoutBenefit>")
        Sw.WriteLine("<ExemptionOrDednUs54>")
        Sw.WriteLine("<ExemptionGrandTotal>0</ExemptionGrandTotal>")
        Sw.WriteLine("</ExemptionOrDednUs54>")
        Sw.WriteLine("<BalanceCG>0</BalanceCG>")
        If Val(Mid(GlYear, 1, 4)) < 2015 Then
            Sw.WriteLine("<LTCGOnListedSecurity>0</LTCGOnListedSecurity>")
            Sw.WriteLine("<LTCGOnUnlistedSecurity>0</LTCGOnUnlistedSecurity>")
        End If
        Sw.WriteLine("</NRIProvisoSec48>")

        ' This ret_cgain row stays open until after IncChargeableHeadCapGain. The deemed-gain and
        ' total lines after this If also read it, so they expect the row to exist too.
        RsStcg.Open("select * from ret_cgain where code = '" & SqlCode & "'", con, 3, 3)
        If RsStcg.RecordCount > 0 Then
            Sw.WriteLine("<SaleofAssetNA>")
            If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                RsCompute1.Open("select * from efile  where code  = '" & SqlCode & "' and  type  = 'SHR_OTH'", con, 3, 3)
                If RsCompute1.RecordCount > 0 Then
                    Sw.WriteLine("<FullValueConsdRecvUnqshr>" & Val(RsCompute1.Fields("txt3").Value & "") & "</FullValueConsdRecvUnqshr>")
                    Sw.WriteLine("<FairMrktValueUnqshr>" & Val(RsCompute1.Fields("txt3").Value & "") & "</FairMrktValueUnqshr>")
                    Sw.WriteLine("<FullValueConsdSec50CA>" & Val(RsCompute1.Fields("txt3").Value & "") & "</FullValueConsdSec50CA>")
                    Sw.WriteLine("<FullValueConsdOthUnqshr>" & Val(RsCompute1.Fields("txt4").Value & "") & "</FullValueConsdOthUnqshr>")
                Else
                    Sw.WriteLine("<FullValueConsdRecvUnqshr>0</FullValueConsdRecvUnqshr>")
                    Sw.WriteLine("<FairMrktValueUnqshr>0</FairMrktValueUnqshr>")
                    Sw.WriteLine("<FullValueConsdSec50CA>0</FullValueConsdSec50CA>")
                    Sw.WriteLine("<FullValueConsdOthUnqshr>0</FullValueConsdOthUnqshr>")
                End If
                RsCompute1.Close()
            End If
            ' As in the short-term block, DedLtcg is taken out of consideration, balance and gain.
            ' For example, fig_666 = 900000 and DedLtcg = 100000 give a balance of 800000, while
            ' the 20% bucket still adds fig_2e unreduced.
            Sw.WriteLine("<FullConsideration>" & Val(RsStcg.Fields("fig_657").Value & "") - DedLtcg & "</FullConsideration>")
            Sw.WriteLine("<DeductSec48>")
            Sw.WriteLine("<AquisitCost>" & Val(RsStcg.Fields("fig_659").Value & "") & "</AquisitCost>")
            Sw.WriteLine("<ImproveCost>" & Val(RsStcg.Fields("fig_660").Value & "") & "</ImproveCost>")
            Sw.WriteLine("<ExpOnTrans>" & Val(RsStcg.Fields("fig_661").Value & "") & "</ExpOnTrans>")
            Sw.WriteLine("<TotalDedn>" & Val(RsStcg.Fields("fig_2biv").Value & "") & "</TotalDedn>")
            Sw.WriteLine("</DeductSec48>")
            Sw.WriteLine("<BalanceCG>" & Val(RsStcg.Fields("fig_666").Value & "") - DedLtcg & "</BalanceCG>")
            Sw.WriteLine("<ExemptionOrDednUs54>")
            FillExDet(5, Sw)
            Sw.WriteLine("<ExemptionGrandTotal>" & Val(RsStcg.Fields("fig_2d").Value & "") & "</ExemptionGrandTotal>")
            Sw.WriteLine("</ExemptionOrDednUs54>")
            Sw.WriteLine("<CapgainonAssets>" & Val(RsStcg.Fields("fig_2e").Value & "") - DedLtcg & "</CapgainonAssets>")
            Fig20 = Fig20 + Val(RsStcg.Fields("fig_2e").Value & "")
            Sw.WriteLine("</SaleofAssetNA>")
        End If

        'End of 7E 
        '8
        If Val(Mid(GlYear, 1, 4)) < 2015 Then
            Sw.WriteLine("<ExemptionOrDednUs54>")
            Sw.WriteLine("<ExemptionGrandTotal>" & Val(RsStcg.Fields("fig_3385").Value & "") & "</ExemptionGrandTotal>")
            Sw.WriteLine("</ExemptionOrDednUs54>")
        Else
            ' Mirrors the short-term deemed section. Any L_2015_DEEM row sets the flag to Y, the
            ' non-54B rows are listed in num1 order, and only the first 54B row becomes the
            ' construction entry.
            RsCompute1.Open("select * from efile where code = '" & SqlCode & "' and type = 'L_2015_DEEM' order by num1", con, 3, 3)
            If RsCompute1.RecordCount > 0 Then
                RsCompute1.Close()
                RsCompute1.Open("select * from efile where txt2<>'54B' and code = '" & SqlCode & "' and type = 'L_2015_DEEM' order by num1", con, 3, 3)
                If RsCompute1.RecordCount > 0 Then RsCompute1.MoveFirst()
                Sw.WriteLine("<UnutilizedLtcgFlag>Y</UnutilizedLtcgFlag>")
                Sw.WriteLine("<UnutilizedCg>")
                Do While Not RsCompute1.EOF
                    Sw.WriteLine("<UnutilizedCgPrvYrDtls>")
                    Sw.WriteLine("<PrvYrInWhichAsstTrnsfrd>" & RsCompute1.Fields("txt1").Value & "" & "</PrvYrInWhichAsstTrnsfrd>")
                    Sw.WriteLine("<SectionClmd>" & RsCompute1.Fields("txt2").Value & "" & "</SectionClmd>")
                    Sw.WriteLine("<YrInWhichAssetAcq>" & Mid(RsCompute1.Fields("txt3").Value & "", 1, 4) & "</YrInWhichAssetAcq>")
                    Sw.WriteLine("<AmtUtilized>" & RsCompute1.Fields("num2").Value & "" & "</AmtUtilized>")
                    Sw.WriteLine("<AmtUnutilized>" & RsCompute1.Fields("num3").Value & "" & "</AmtUnutilized>")
                    Sw.WriteLine("</UnutilizedCgPrvYrDtls>")
                    RsCompute1.MoveNext()
                Loop
                Sw.WriteLine("</UnutilizedCg>")
                RsCompute1.Close()
                RsCompute1.Open("select * from efile where txt2='54B' and code = '" & SqlCode & "' and type = 'L_2015_DEEM' order by num1", con, 3, 3)
                If RsCompute1.RecordCount > 0 Then
                    RsCompute1.MoveFirst()
                    Sw.WriteLine("<UnutilizedCgConst>")
                    Sw.WriteLine("<UnutilizedCgPrvYrDtlsConst>")
                    Sw.WriteLine("<PrvYrInWhichAsstTrnsfrd>" & RsCompute1.Fields("txt1").Value & "" & "</PrvYrInWhichAsstTrnsfrd>")
                    Sw.WriteLine("<SectionClmd>" & RsCompute1.Fields("txt2").Value & "" & "</SectionClmd>")
                    Sw.WriteLine("<YrInWhichAssetAcq>" & Mid(RsCompute1.Fields("txt3").Value & "", 1, 4) & "</YrInWhichAssetAcq>")
                    Sw.WriteLine("<AmtUtilized>" & RsCompute1.Fields("num2").Value & "" & "</AmtUtilized>")
                    Sw.WriteLine("<AmtUnutilized>" & RsCompute1.Fields("num3").Value & "" & "</AmtUnutilized>")
                    Sw.WriteLine("</UnutilizedCgPrvYrDtlsConst>")
                    Sw.WriteLine("</UnutilizedCgConst>")
                End If
            Else
                Sw.WriteLine("<UnutilizedLtcgFlag>N</UnutilizedLtcgFlag>")
            End If
            RsCompute1.Close()
            If Val(RsStcg.Fields("fig_3385").Value & "") <> 0 Then
                Sw.WriteLine("<AmtDeemedLtcg>" & Val(RsStcg.Fields("fig_3385").Value & "") & "</AmtDeemedLtcg>")
            End If
            ' Always written from 2015 as fig_3385 plus DedLtcg. For example, 20000 + 100000 gives
            ' 120000.
            Sw.WriteLine("<TotalAmtDeemedLtcg>" & Val(RsStcg.Fields("fig_3385").Value & "") + DedLtcg & "</TotalAmtDeemedLtcg>")
            If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                Sw.WriteLine("<TotalAmtNotTaxUsDTAALtcg>0</TotalAmtNotTaxUsDTAALtcg>")
            End If
            Sw.WriteLine("<TotalAmtTaxUsDTAALtcg>" & 0 & "</TotalAmtTaxUsDTAALtcg>")
        End If
        ' Runs for every year, so the deemed long-term amount always counts toward the 20% bucket.
        Fig20 = Fig20 + Val(RsStcg.Fields("fig_3385").Value & "")
        Sw.WriteLine("<TotalLTCG>" & Val(RsStcg.Fields("fig_3390").Value & "") & "</TotalLTCG>")
        '9
        Sw.WriteLine("</LongTermCapGain>")
        ' Written after LongTermCapGain closes but before this recordset is closed, because it
        ' reads the same ret_cgain row.
        Sw.WriteLine("<IncChargeableHeadCapGain>" & Val(RsStcg.Fields("fig_3400").Value & "") & "</IncChargeableHeadCapGain>")
        RsStcg.Close()

        '10
        Dim TDeduct As Double
        TDeduct = 0
        Sw.WriteLine("<DeducClaimInfo>")
        ' Before 2018 every Cap2014_4 row becomes a generic DeducClaimDtls entry. From 2018 the
        ' rows are ordered by txt1 and only section 54EC is accepted.
        If Val(Mid(GlYear, 1, 4)) < 2018 Then
            RsStcg.Open("select * from efile where code = '" & SqlCode & "' and type = 'Cap2014_4'", con, 3, 3)
            If RsStcg.RecordCount > 0 Then
                RsStcg.MoveFirst()
                Do While Not RsStcg.EOF
                    Sw.WriteLine("<DeducClaimDtls>")
                    ' The section code is upper-cased, dates pass through the date-formatting
                    ' helper, and amounts pass through Val.
                    Sw.WriteLine("<DeductedSecCode>" & UCase(RsStcg.Fields("txt1").Value & "") & "</DeductedSecCode>")
                    Sw.WriteLine("<AmtDeducted>" & Val(RsStcg.Fields("num1").Value & "") & "</AmtDeducted>")
                    Sw.WriteLine("<CostofAsset>" & Val(RsStcg.Fields("num2").Value & "") & "</CostofAsset>")
                    Sw.WriteLine("<DateofAcquist>" & JalriviaDate(RsStcg.Fields("txt2").Value & "") & "</DateofAcquist>")
                    Sw.WriteLine("<AmtDeposited>" & Val(RsStcg.Fields("num3").Value & "") & "</AmtDeposited>")
                    Sw.WriteLine("</DeducClaimDtls>")
                    ' TDeduct sums num1 over every row. For example, claims of 30000 and 20000
                    ' give a TotDeductClaim of 50000, and no rows give 0.
                    TDeduct = TDeduct + Val(RsStcg.Fields("num1").Value & "")
                    RsStcg.MoveNext()
                Loop
            End If
            RsStcg.Close()
        Else
            RsStcg.Open("select * from efile where code = '" & SqlCode & "' and type = 'Cap2014_4' order by txt1", con, 3, 3)
            If RsStcg.RecordCount > 0 Then
                RsStcg.MoveFirst()
                Do While Not RsStcg.EOF
                    ' The test uses the upper-cased code, so "54ec" also matches. Any other code
                    ' shows a message, and End stops the program, so no further XML is written.
                    If UCase(RsStcg.Fields("txt1").Value & "") = "54EC" Then
                        Sw.WriteLine("<DeducClaimDtlsUs54EC>")
                        Sw.WriteLine("<DateofTransfer>" & JalriviaDate(RsStcg.Fields("txt4").Value & "") & "</DateofTransfer>")
                        Sw.WriteLine("<AmtInvested>" & Val(RsStcg.Fields("num2").Value & "") & "</AmtInvested>")
                        Sw.WriteLine("<DateofInvestment>" & JalriviaDate(RsStcg.Fields("txt2").Value & "") & "</DateofInvestment>")
                        Sw.WriteLine("<AmtDeducted>" & Val(RsStcg.Fields("num1").Value & "") & "</AmtDeducted>")
                        Sw.WriteLine("</DeducClaimDtlsUs54EC>")
                    Else
                        MsgBox("Please contact JALRIVIA for Capital Gain Ded.")
                        End
                    End If
                    TDeduct = TDeduct + Val(RsStcg.Fields("num1").Value & "")
                    RsStcg.MoveNext()
                Loop
            End If
            RsStcg.Close()
        End If
        Sw.WriteLine("<TotDeductClaim>" & TDeduct & "</TotDeductClaim>")
        Sw.WriteLine("</DeducClaimInfo>")
        '11        
        Sw.WriteLine("<CurrYrLosses>")
        '11A
        Sw.WriteLine("<InLossSetOff>")
        Sw.WriteLine("<TypeOfCapGain>LOSS_TO_BE_SET_OFF</TypeOfCapGain>")
        ' Each negative bucket is reported as a positive loss to set off; for example, FigAR =
        ' -12000 gives 12000. A zero or positive bucket gives 0.
        Sw.WriteLine("<StclSetoff15Per>" & IIf(Fig15 < 0, Fig15 * -1, 0) & "</StclSetoff15Per>")
        Sw.WriteLine("<StclSetoff30Per>" & IIf(Fig30 < 0, Fig30 * -1, 0) & "</StclSetoff30Per>")
        Sw.WriteLine("<StclSetoffAppRate>" & IIf(FigAR < 0, FigAR * -1, 0) & "</StclSetoffAppRate>")
        Sw.WriteLine("<LtclSetOff10Per>" & IIf(Fig10 < 0, Fig10 * -1, 0) & "</LtclSetOff10Per>")
        Sw.WriteLine("<LtclSetOff20Per>" & IIf(Fig20 < 0, Fig20 * -1, 0) & "</LtclSetOff20Per>")
        Sw.WriteLine("</InLossSetOff>")

        ' Per-bucket totals of losses already set off against gains. They feed TotLossSetOff and
        ' are subtracted in LossRemainSetOff.
        Dim Fig15_Adj As Double = 0
        Dim Fig30_Adj As Double = 0
        Dim FigAR_Adj As Double = 0
        Dim Fig10_Adj As Double = 0
        Dim Fig20_Adj As Double = 0

        '11B
        Sw.WriteLine("<InStcg15Per>")
        Sw.WriteLine("<TypeOfCapGain>STCG_PER_15</TypeOfCapGain>")
        ' Only a positive 15% bucket counts as current-year income.
        Sw.WriteLine("<CurrYearIncome>" & IIf(Fig15 > 0, Fig15, 0) & "</CurrYearIncome>")
        Sw.WriteLine("<StclSetoff30Per>0</StclSetoff30Per>")
        ' A BCap2014_1 row gives the applicable-rate loss set off against the 15% gain. For
        ' example, Fig15 = 40000 and num3 = 15000 give a CurrYrCapGain of 25000, also stored in
        ' CFIG1. Without a row, the gain is written as 0 and this method leaves CFIG1 unchanged.
        RsStcg.Open("select * from efile where code = '" & SqlCode & "' and type = 'BCap2014_1'", con, 3, 3)
        If RsStcg.RecordCount > 0 Then
            Sw.WriteLine("<StclSetoffAppRate>" & RsStcg.Fields("num3").Value & "</StclSetoffAppRate>")
            FigAR_Adj = FigAR_Adj + Val(RsStcg.Fields("num3").Value & "")
            Sw.WriteLine("<CurrYrCapGain>" & IIf(Fig15 > 0, Fig15, 0) - Val(RsStcg.Fields("num3").Value & "") & "</CurrYrCapGain>")
            CFIG1 = IIf(Fig15 > 0, Fig15, 0) - Val(RsStcg.Fields("num3").Value & "")
        Else
            Sw.WriteLine("<StclSetoffAppRate>0</StclSetoffAppRate>")
            Sw.WriteLine("<CurrYrCapGain>0</CurrYrCapGain>")
        End If
        RsStcg.Close()
        Sw.WriteLine("</InStcg15Per>")

        '11C
        Sw.WriteLine("<InStcg30Per>")
        Sw.WriteLine("<TypeOfCapGain>STCG_PER_30</TypeOfCapGain>")
        ' The 30% section reads no set-off data. Its gain is the positive part of Fig30, which is
        ' also kept in CFIG2.
        Sw.WriteLine("<CurrYearIncome>" & IIf(Fig30 > 0, Fig30, 0) & "</CurrYearIncome>")
        Sw.WriteLine("<StclSetoff15Per>0</StclSetoff15Per>")
        Sw.WriteLine("<StclSetoffAppRate>0</StclSetoffAppRate>")
        Sw.WriteLine("<CurrYrCapGain>" & IIf(Fig30 > 0, Fig30, 0) & "</CurrYrCapGain>")
        CFIG2 = IIf(Fig30 > 0, Fig30, 0)
        Sw.WriteLine("</InStcg30Per>")
        '11D
        Sw.WriteLine("<InStcgAppRate>")
        Sw.WriteLine("<TypeOfCapGain>STCG_PER_APP_RATE</TypeOfCapGain>")
        ' When a cgain_e row exists, its precomputed columns num4_1, num4_2, num4_3 and num4_7 are
        ' written as stored, and num4_7 goes to CFIG3. Otherwise only the income line uses FigAR,
        ' and the gain is written as 0.
        RsStcg.Open("select * from cgain_e where code = '" & SqlCode & "' and type = 'CGAIN_E'", con, 3, 3)
        If RsStcg.RecordCount > 0 Then
            Sw.WriteLine("<CurrYearIncome>" & RsStcg.Fields("num4_1").Value & "</CurrYearIncome>")
            Sw.WriteLine("<StclSetoff15Per>" & RsStcg.Fields("num4_2").Value & "</StclSetoff15Per>")
            Sw.WriteLine("<StclSetoff30Per>" & RsStcg.Fields("num4_3").Value & "</StclSetoff30Per>")
            Sw.WriteLine("<CurrYrCapGain>" & RsStcg.Fields("num4_7").Value & "</CurrYrCapGain>")
            CFIG3 = RsStcg.Fields("num4_7").Value
        Else
            Sw.WriteLine("<CurrYearIncome>" & IIf(FigAR > 0, FigAR, 0) & "</CurrYearIncome>")
            Sw.WriteLine("<StclSetoff15Per>0</StclSetoff15Per>")
            Sw.WriteLine("<StclSetoff30Per>0</StclSetoff30Per>")
            Sw.WriteLine("<CurrYrCapGain>0</CurrYrCapGain>")
        End If
        RsStcg.Close()
        Sw.WriteLine("</InStcgAppRate>")
        '11E
        Sw.WriteLine("<InLtcg10Per>")
        Sw.WriteLine("<TypeOfCapGain>LTCG_PER_10</TypeOfCapGain>")
        Sw.WriteLine("<CurrYearIncome>" & IIf(Fig10 > 0, Fig10, 0) & "</CurrYearIncome>")
        ' A BCap2014_4 row holds the losses set off against the 10% gain. num1, num2, num3 and
        ' num5 are added to the 15%, 30%, applicable-rate and 20% adjustment totals and subtracted
        ' from the gain. For example, Fig10 = 50000 with num1 = 10000 and the rest 0 gives 40000,
        ' also stored in CFIG4.
        RsStcg.Open("select * from efile where code = '" & SqlCode & "' and type = 'BCap2014_4'", con, 3, 3)
        If RsStcg.RecordCount > 0 Then
            Sw.WriteLine("<StclSetoff15Per>" & RsStcg.Fields("num1").Value & "</StclSetoff15Per>")
            Sw.WriteLine("<StclSetoff30Per>" & RsStcg.Fields("num2").Value & "</StclSetoff30Per>")
            Sw.WriteLine("<StclSetoffAppRate>" & RsStcg.Fields("num3").Value & "</StclSetoffAppRate>")
            Sw.WriteLine("<LtclSetOff20Per>" & RsStcg.Fields("num5").Value & "</LtclSetOff20Per>")
            Fig15_Adj = Fig15_Adj + Val(RsStcg.Fields("num1").Value & "")
            Fig30_Adj = Fig30_Adj + Val(RsStcg.Fields("num2").Value & "")
            FigAR_Adj = FigAR_Adj + Val(RsStcg.Fields("num3").Value & "")
            Fig20_Adj = Fig20_Adj + Val(RsStcg.Fields("num5").Value & "")
            Sw.WriteLine("<CurrYrCapGain>" & IIf(Fig10 > 0, Fig10, 0) - Val(RsStcg.Fields("num1").Value & "") - Val(RsStcg.Fields("num2").Value & "") - Val(RsStcg.Fields("num3").Value & "") - Val(RsStcg.Fields("num5").Value & "") & "</CurrYrCapGain>")
            CFIG4 = IIf(Fig10 > 0, Fig10, 0) - Val(RsStcg.Fields("num1").Value & "") - Val(RsStcg.Fields("num2").Value & "") - Val(RsStcg.Fields("num3").Value & "") - Val(RsStcg.Fields("num5").Value & "")
        Else
            Sw.WriteLine("<StclSetoff15Per>0</StclSetoff15Per>")
            Sw.WriteLine("<StclSetoff30Per>0</StclSetoff30Per>")
            Sw.WriteLine("<StclSetoffAppRate>0</StclSetoffAppRate>")
            Sw.WriteLine("<LtclSetOff20Per>0</LtclSetOff20Per>")
            Sw.WriteLine("<CurrYrCapGain>0</CurrYrCapGain>")
        End If
        RsStcg.Close()
        Sw.WriteLine("</InLtcg10Per>")
        '11F
        Sw.WriteLine("<InLtcg20Per>")
        Sw.WriteLine("<TypeOfCapGain>LTCG_PER_20</TypeOfCapGain>")
        ' The 20% section reads the same cgain_e row as the applicable-rate section. Its Num6
        ' columns supply the figures, Num6_7 goes to CFIG5, and the set-off columns feed the
        ' adjustment totals. Without a row, the positive part of Fig20 is both income and gain.
        RsStcg.Open("select * from cgain_e where code = '" & SqlCode & "' and type = 'CGAIN_E'", con, 3, 3)
        If RsStcg.RecordCount > 0 Then
            Sw.WriteLine("<CurrYearIncome>" & RsStcg.Fields("Num6_1").Value & "</CurrYearIncome>")
            Sw.WriteLine("<StclSetoff15Per>" & RsStcg.Fields("Num6_2").Value & "</StclSetoff15Per>")
            Sw.WriteLine("<StclSetoff30Per>" & RsStcg.Fields("Num6_3").Value & "</StclSetoff30Per>")
            Sw.WriteLine("<StclSetoffAppRate>" & RsStcg.Fields("Num6_4").Value & "</StclSetoffAppRate>")
            Sw.WriteLine("<LtclSetOff10Per>" & RsStcg.Fields("Num6_5").Value & "</LtclSetOff10Per>")
            Sw.WriteLine("<CurrYrCapGain>" & RsStcg.Fields("Num6_7").Value & "</CurrYrCapGain>")
            CFIG5 = RsStcg.Fields("Num6_7").Value
            Fig15_Adj = Fig15_Adj + Val(RsStcg.Fields("num6_2").Value & "")
            Fig30_Adj = Fig30_Adj + Val(RsStcg.Fields("num6_3").Value & "")
            FigAR_Adj = FigAR_Adj + Val(RsStcg.Fields("num6_4").Value & "")
            Fig10_Adj = Fig10_Adj + Val(RsStcg.Fields("num6_5").Value & "")
        Else
            Sw.WriteLine("<CurrYearIncome>" & IIf(Fig20 > 0, Fig20, 0) & "</CurrYearIncome>")
            Sw.WriteLine("<StclSetoff15Per>0</StclSetoff15Per>")
            Sw.WriteLine("<StclSetoff30Per>0</StclSetoff30Per>")
            Sw.WriteLine("<StclSetoffAppRate>0</StclSetoffAppRate>")
            Sw.WriteLine("<LtclSetOff10Per>0</LtclSetOff10Per>")
            Sw.WriteLine("<CurrYrCapGain>" & IIf(Fig20 > 0, Fig20, 0) & "</CurrYrCapGain>")
        End If
        RsStcg.Close()
        Sw.WriteLine("</InLtcg20Per>")
        '11G
        Sw.WriteLine("<TotLossSetOff>")
        Sw.WriteLine("<TypeOfCapGain>TOT_LOSS_SET_OFF</TypeOfCapGain>")
        ' Totals of the adjustments collected from BCap2014_1, BCap2014_4 and cgain_e above.
        Sw.WriteLine("<StclSetoff15Per>" & Fig15_Adj & "</StclSetoff15Per>")
        Sw.WriteLine("<StclSetoff30Per>" & Fig30_Adj & "</StclSetoff30Per>")
        Sw.WriteLine("<StclSetoffAppRate>" & FigAR_Adj & "</StclSetoffAppRate>")
        Sw.WriteLine("<LtclSetOff10Per>" & Fig10_Adj & "</LtclSetOff10Per>")
        Sw.WriteLine("<LtclSetOff20Per>" & Fig20_Adj & "</LtclSetOff20Per>")
        Sw.WriteLine("</TotLossSetOff>")
        '11H
        Sw.WriteLine("<LossRemainSetOff>")
        Sw.WriteLine("<TypeOfCapGain>LOSS_REMAIN_SET_OFF</TypeOfCapGain>")
        ' Remaining loss is the loss magnitude minus what was set off. For example, Fig15 = -30000
        ' with Fig15_Adj = 10000 leaves 20000. A bucket that is not negative shows 0 whatever its
        ' adjustment.
        Sw.WriteLine("<StclSetoff15Per>" & IIf(Fig15 < 0, ((Fig15 * (-1)) - Fig15_Adj), 0) & "</StclSetoff15Per>")
        Sw.WriteLine("<StclSetoff30Per>" & IIf(Fig30 < 0, ((Fig30 * (-1)) - Fig30_Adj), 0) & "</StclSetoff30Per>")
        Sw.WriteLine("<StclSetoffAppRate>" & IIf(FigAR < 0, ((FigAR * (-1)) - FigAR_Adj), 0) & "</StclSetoffAppRate>")
        Sw.WriteLine("<LtclSetOff10Per>" & IIf(Fig10 < 0, ((Fig10 * (-1)) - Fig10_Adj), 0) & "</LtclSetOff10Per>")
        Sw.WriteLine("<LtclSetOff20Per>" & IIf(Fig20 < 0, ((Fig20 * (-1)) - Fig20_Adj), 0) & "</LtclSetOff20Per>")
        Sw.WriteLine("</LossRemainSetOff>")
        '11I
        Sw.WriteLine("</CurrYrLosses>")
        ' The quarter-wise accrual table reads the ret_cgain row once more, again without a
        ' row-count check.
        RsStcg.Open("select * from ret_cgain where code = '" & SqlCode & "'", con, 3, 3)
        Sw.WriteLine("<AccruOrRecOfCG>")
        Sw.WriteLine("<ShortTermUnder15Per>")
        Sw.WriteLine("<DateRange>")
        ' Only the first period of each filled table is clamped: a positive value is written, and
        ' anything else becomes 0. Later periods are written through ToString as stored, so a Null
        ' field yields an empty element.
        Sw.WriteLine("<Upto15Of6>" & IIf(Val((RsStcg.Fields("Fig_s1_5").Value).ToString & "") > 0, ((RsStcg.Fields("Fig_s1_5").Value).ToString), 0) & "</Upto15Of6> ")
        Sw.WriteLine("<Up16Of6To15Of9>" & ((RsStcg.Fields("Fig_s1_1").Value).ToString) & "</Up16Of6To15Of9> ")
        Sw.WriteLine("<Up16Of9To15Of12>" & ((RsStcg.Fields("Fig_s1_2").Value).ToString) & "</Up16Of9To15Of12> ")
        Sw.WriteLine("<Up16Of12To15Of3>" & ((RsStcg.Fields("Fig_s1_3").Value).ToString) & "</Up16Of12To15Of3> ")
        Sw.WriteLine("<Up16Of3To31Of3>" & ((RsStcg.Fields("Fig_s1_4").Value).ToString) & "</Up16Of3To31Of3> ")
        Sw.WriteLine("</DateRange>")
        Sw.WriteLine("</ShortTermUnder15Per>")
        Sw.WriteLine(" <ShortTermUnder30Per>")
        Sw.WriteLine(" <DateRange>")
        ' The 30% accrual table has no data source here and is always written as zeros.
        Sw.WriteLine("<Upto15Of6>" & 0 & "</Upto15Of6> ")
        Sw.WriteLine("<Up16Of6To15Of9>" & 0 & "</Up16Of6To15Of9>")
        Sw.WriteLine("<Up16Of9To15Of12>" & 0 & "</Up16Of9To15Of12> ")
        Sw.WriteLine("<Up16Of12To15Of3>" & 0 & "</Up16Of12To15Of3> ")
        Sw.WriteLine("<Up16Of3To31Of3>" & 0 & "</Up16Of3To31Of3> ")
        Sw.WriteLine("</DateRange>")
        Sw.WriteLine("</ShortTermUnder30Per>")
        Sw.WriteLine(" <ShortTermUnderAppRate>")
        Sw.WriteLine(" <DateRange>")
        Sw.WriteLine("<Upto15Of6>" & IIf(Val((RsStcg.Fields("Fig_s1_c").Value).ToString & "") > 0, ((RsStcg.Fields("Fig_s1_c").Value).ToString), 0) & "</Upto15Of6> ")
        Sw.WriteLine("<Up16Of6To15Of9>" & ((RsStcg.Fields("Fig_s1").Value).ToString) & "</Up16Of6To15Of9> ")
        Sw.WriteLine("<Up16Of9To15Of12>" & ((RsStcg.Fields("Fig_s2").Value).ToString) & "</Up16Of9To15Of12> ")
        Sw.WriteLine("<Up16Of12To15Of3>" & ((RsStcg.Fields("Fig_s3").Value).ToString) & "</Up16Of12To15Of3> ")
        Sw.WriteLine("<Up16Of3To31Of3>" & ((RsStcg.Fields("Fig_s4").Value).ToString) & " </Up16Of3To31Of3> ")
        Sw.WriteLine("</DateRange>")
        Sw.WriteLine("</ShortTermUnderAppRate>")
        Sw.WriteLine(" <LongTermUnder10Per>")
        Sw.WriteLine(" <DateRange>")
        Sw.WriteLine("<Upto15Of6>" & IIf(Val((RsStcg.Fields("Fig_l1_5").Value).ToString & "") > 0, ((RsStcg.Fields("Fig_l1_5").Value).ToString), 0) & "</Upto15Of6> ")
        Sw.WriteLine("<Up16Of6To15Of9>" & ((RsStcg.Fields("Fig_l1_1").Value).ToString) & "</Up16Of6To15Of9> ")
        Sw.WriteLine("<Up16Of9To15Of12>" & ((RsStcg.Fields("Fig_l1_2").Value).ToString) & "</Up16Of9To15Of12> ")
        Sw.WriteLine("<Up16Of12To15Of3>" & ((RsStcg.Fields("Fig_l1_3").Value).ToString) & "</Up16Of12To15Of3> ")
        Sw.WriteLine("<Up16Of3To31Of3>" & ((RsStcg.Fields("Fig_l1_4").Value).ToString) & "</Up16Of3To31Of3> ")
        Sw.WriteLine("</DateRange>")
        Sw.WriteLine("</LongTermUnder10Per>")
        Sw.WriteLine(" <LongTermUnder20Per>")
        Sw.WriteLine(" <DateRange>")
        Sw.WriteLine("<Upto15Of6>" & IIf(Val((RsStcg.Fields("Fig_l1_c").Value).ToString & "") > 0, ((RsStcg.Fields("Fig_l1_c").Value).ToString), 0) & "</Upto15Of6> ")
        Sw.WriteLine("<Up16Of6To15Of9>" & ((RsStcg.Fields("Fig_l1").Value).ToString) & "</Up16Of6To15Of9> ")
        Sw.WriteLine("<Up16Of9To15Of12>" & ((RsStcg.Fields("Fig_l2").Value).ToString) & "</Up16Of9To15Of12> ")
        Sw.WriteLine("<Up16Of12To15Of3>" & ((RsStcg.Fields("Fig_l3").Value).ToString) & "</Up16Of12To15Of3> ")
        Sw.WriteLine("<Up16Of3To31Of3>" & ((RsStcg.Fields("Fig_l4").Value).ToString) & "</Up16Of3To31Of3> ")
        Sw.WriteLine("</DateRange>")
        Sw.WriteLine("</LongTermUnder20Per>")
        Sw.WriteLine("</AccruOrRecOfCG>")
        Sw.WriteLine("</ScheduleCG>")
        Finally
        ' Closing the writer flushes its buffered lines and closes the underlying FileStream.
        ' Because it sits in Finally, the file is released even when a query or field read above
        ' throws.
        Sw.Close()
        End Try

    End Sub
#End Region
End Class
