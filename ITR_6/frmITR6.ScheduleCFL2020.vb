' Appends the carry-forward loss schedule, as XML text, to the client's duplicate file for the
' code held in mdMain.Glcode. ScheduleCFL_Details_2020 reads the first ret_cfloss row for that
' code through mdMain.con. It turns that row's fig_<kind>_<suffix> columns into elements: one
' optional block per year, from LossCFFromPrev7thYearFromAY down to LossCFCurrentAssmntYear,
' followed by six summary blocks that are always written. Every business-loss figure is derived
' the same way, as fig_b less fig_4 less fig_7 of the same suffix, and the two unit-holder blocks
' hold only fixed zeros. The file is opened in append mode, so the schedule lands after whatever
' is already in the file, and nothing is written when the code has no row.
Partial Public Class frmITR6
    Inherits System.Windows.Forms.Form


    ' ********************************************************************************
    ' Schedule CFL
    ' ********************************************************************************
    Public Sub ScheduleCFL_Details_2020(ByRef das As DataSet)
        ' Append mode creates the file if it is missing and starts writing at its end. Repeated
        ' calls therefore add repeated schedules rather than overwriting one. The file is opened
        ' before the query runs, so it is created or touched even when no row is found.
        Dim fsFile As New IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        Dim rsVal As ADODB.Recordset
        ' The writer wraps fsFile, and closing sw in the Finally block also closes that stream.
        ' Text written through sw may stay buffered until that close.
        Dim sw As New IO.StreamWriter(fsFile)

        ' The recordset is created before Try so that the Finally block always has an object whose
        ' State it can test.
        rsVal = New ADODB.Recordset
        Try
        ' A client-side cursor makes RecordCount below an actual count. With a server-side cursor
        ' ADO can report -1, and the check below would then skip the whole schedule.
        rsVal.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Single quotes in the trimmed code are doubled so the value stays one SQL string literal.
        ' For example, AB'C is sent as 'AB''C'.
        rsVal.Open("select * from ret_cfloss where code = '" & Replace(Trim(mdMain.Glcode), "'", "''") & "'", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' Only the first matching row is read, and any further rows for the same code are ignored.
        ' With no row, neither the opening nor the closing ScheduleCFL tag is written, so the file
        ' gains nothing.
        If rsVal.RecordCount > 0 Then
            ' Every Fields read below comes from this row, because no MoveNext follows.
            rsVal.MoveFirst()

            sw.WriteLine("<ScheduleCFL>")
            ' Each year block uses the same gate: it is written only if at least one of seven
            ' figures for its suffix is non-zero under Val. Val reads the leading number of a
            ' value and gives 0 for text that has none. fig_9 takes part in the gate but is not
            ' written inside the block, so a row whose only non-zero figure is fig_9_0 still
            ' yields a block of zeros with its filing date. Suffix 0 feeds this 7th-year block,
            ' and the blocks after it read suffixes 7, 6, 5, 4, 3, 2 and 1 in that order.
            If Val(rsVal.Fields("fig_7_0").Value) <> 0 Or Val(rsVal.Fields("fig_3_0").Value) <> 0 Or Val(rsVal.Fields("fig_b_0").Value) <> 0 Or Val(rsVal.Fields("fig_4_0").Value) <> 0 Or Val(rsVal.Fields("fig_t_0").Value) <> 0 Or Val(rsVal.Fields("fig_c_0").Value) <> 0 Or Val(rsVal.Fields("fig_9_0").Value) <> 0 Then
                sw.WriteLine("<LossCFFromPrev7thYearFromAY>")
                sw.WriteLine("<CarryFwdLossDetail>")
                ' Joining with "" hands JalriviaDate a string even when the stored date is null. The
                ' date is written as JalriviaDate returns it.
                sw.WriteLine("<DateOfFiling>" & mdMain.JalriviaDate(rsVal.Fields("fig_2_0").Value & "") & "</DateOfFiling>")
                ' House-property loss is written as both the loss and the total, because the PTI
                ' part beside it is a fixed 0. The total therefore always equals the loss.
                sw.WriteLine("<HPLossCF>" & Val(rsVal.Fields("fig_3_0").Value) & "</HPLossCF>")
                sw.WriteLine("<HPPTILossCF>0</HPPTILossCF>")
                sw.WriteLine("<TotalHPPTILossCF>" & Val(rsVal.Fields("fig_3_0").Value) & "</TotalHPPTILossCF>")
                ' In VB the & operator binds more loosely than -, so the subtraction finishes
                ' before the text is joined. For example, fig_b_0 = 100000, fig_4_0 = 20000 and
                ' fig_7_0 = 5000 put 75000 in the element. A result below zero is written with its
                ' minus sign.
                sw.WriteLine("<BroughtFrwrdBusLoss>" & Val(rsVal.Fields("fig_b_0").Value) - Val(rsVal.Fields("fig_4_0").Value) - Val(rsVal.Fields("fig_7_0").Value) & "</BroughtFrwrdBusLoss>")
                ' The same difference is computed again for the set-off element, so both
                ' business-loss elements in a year block always carry the same value.
                sw.WriteLine("<BroughtFrwdBusLossSetOffDrYr>" & Val(rsVal.Fields("fig_b_0").Value) - Val(rsVal.Fields("fig_4_0").Value) - Val(rsVal.Fields("fig_7_0").Value) & "</BroughtFrwdBusLossSetOffDrYr>")
                ' fig_7 is written here on its own and is also one of the amounts taken out of
                ' fig_b above. The block therefore reports it apart from the business loss, not
                ' inside it.
                sw.WriteLine("<LossFrmSpecifiedBusCF>" & Val(rsVal.Fields("fig_7_0").Value) & "</LossFrmSpecifiedBusCF>")
                sw.WriteLine("<LossFrmLifeInsBusUs115B>0</LossFrmLifeInsBusUs115B>")
                ' Short-term and long-term capital-gain losses follow the house-property pattern:
                ' the figure, a PTI of literal 0, and a total equal to the figure.
                sw.WriteLine("<STCGLossCF>" & Val(rsVal.Fields("fig_t_0").Value) & "</STCGLossCF>")
                sw.WriteLine("<STCGPTILossCF>" & 0 & "</STCGPTILossCF>")
                sw.WriteLine("<TotalSTCGPTILossCF>" & Val(rsVal.Fields("fig_t_0").Value) & "</TotalSTCGPTILossCF>")
                sw.WriteLine("<LTCGLossCF>" & Val(rsVal.Fields("fig_c_0").Value) & "</LTCGLossCF>")
                sw.WriteLine("<LTCGPTILossCF>0</LTCGPTILossCF>")
                sw.WriteLine("<TotalLTCGPTILossCF>" & Val(rsVal.Fields("fig_c_0").Value) & "</TotalLTCGPTILossCF>")
                sw.WriteLine("</CarryFwdLossDetail>")
                sw.WriteLine("</LossCFFromPrev7thYearFromAY>")
            End If


            If Val(rsVal.Fields("fig_7_7").Value) <> 0 Or Val(rsVal.Fields("fig_3_7").Value) <> 0 Or Val(rsVal.Fields("fig_b_7").Value) <> 0 Or Val(rsVal.Fields("fig_4_7").Value) <> 0 Or Val(rsVal.Fields("fig_t_7").Value) <> 0 Or Val(rsVal.Fields("fig_c_7").Value) <> 0 Or Val(rsVal.Fields("fig_9_7").Value) <> 0 Then
                ' Same layout as the 7th-year block, reading the _7 columns for the 6th year. The
                ' date again becomes a string by joining with "" before JalriviaDate sees it.
                sw.WriteLine("<LossCFFromPrev6thYearFromAY>")
                sw.WriteLine("<CarryFwdLossDetail>")
                sw.WriteLine("<DateOfFiling>" & mdMain.JalriviaDate(rsVal.Fields("fig_2_7").Value & "") & "</DateOfFiling>")
                sw.WriteLine("<HPLossCF>" & Val(rsVal.Fields("fig_3_7").Value) & "</HPLossCF>")
                sw.WriteLine("<HPPTILossCF>0</HPPTILossCF>")
                sw.WriteLine("<TotalHPPTILossCF>" & Val(rsVal.Fields("fig_3_7").Value) & "</TotalHPPTILossCF>")
                sw.WriteLine("<BroughtFrwrdBusLoss>" & Val(rsVal.Fields("fig_b_7").Value) - Val(rsVal.Fields("fig_4_7").Value) - Val(rsVal.Fields("fig_7_7").Value) & "</BroughtFrwrdBusLoss>")
                sw.WriteLine("<BroughtFrwdBusLossSetOffDrYr>" & Val(rsVal.Fields("fig_b_7").Value) - Val(rsVal.Fields("fig_4_7").Value) - Val(rsVal.Fields("fig_7_7").Value) & "</BroughtFrwdBusLossSetOffDrYr>")
                sw.WriteLine("<LossFrmSpecifiedBusCF>" & Val(rsVal.Fields("fig_7_7").Value) & "</LossFrmSpecifiedBusCF>")
                sw.WriteLine("<LossFrmLifeInsBusUs115B>0</LossFrmLifeInsBusUs115B>")
                sw.WriteLine("<STCGLossCF>" & Val(rsVal.Fields("fig_t_7").Value) & "</STCGLossCF>")
                sw.WriteLine("<STCGPTILossCF>" & 0 & "</STCGPTILossCF>")
                sw.WriteLine("<TotalSTCGPTILossCF>" & Val(rsVal.Fields("fig_t_7").Value) & "</TotalSTCGPTILossCF>")
                sw.WriteLine("<LTCGLossCF>" & Val(rsVal.Fields("fig_c_7").Value) & "</LTCGLossCF>")
                sw.WriteLine("<LTCGPTILossCF>0</LTCGPTILossCF>")
                sw.WriteLine("<TotalLTCGPTILossCF>" & Val(rsVal.Fields("fig_c_7").Value) & "</TotalLTCGPTILossCF>")
                sw.WriteLine("</CarryFwdLossDetail>")
                sw.WriteLine("</LossCFFromPrev6thYearFromAY>")
            End If

            If Val(rsVal.Fields("fig_7_6").Value) <> 0 Or Val(rsVal.Fields("fig_3_6").Value) <> 0 Or Val(rsVal.Fields("fig_b_6").Value) <> 0 Or Val(rsVal.Fields("fig_4_6").Value) <> 0 Or Val(rsVal.Fields("fig_t_6").Value) <> 0 Or Val(rsVal.Fields("fig_c_6").Value) <> 0 Or Val(rsVal.Fields("fig_9_6").Value) <> 0 Then
                ' Same layout again, reading the _6 columns for the 5th year.
                sw.WriteLine("<LossCFFromPrev5thYearFromAY>")
                sw.WriteLine("<CarryFwdLossDetail>")
                sw.WriteLine("<DateOfFiling>" & mdMain.JalriviaDate(rsVal.Fields("fig_2_6").Value & "") & "</DateOfFiling>")
                sw.WriteLine("<HPLossCF>" & Val(rsVal.Fields("fig_3_6").Value) & "</HPLossCF>")
                sw.WriteLine("<HPPTILossCF>0</HPPTILossCF>")
                sw.WriteLine("<TotalHPPTILossCF>" & Val(rsVal.Fields("fig_3_6").Value) & "</TotalHPPTILossCF>")
                sw.WriteLine("<BroughtFrwrdBusLoss>" & Val(rsVal.Fields("fig_b_6").Value) - Val(rsVal.Fields("fig_4_6").Value) - Val(rsVal.Fields("fig_7_6").Value) & "</BroughtFrwrdBusLoss>")
                sw.WriteLine("<BroughtFrwdBusLossSetOffDrYr>" & Val(rsVal.Fields("fig_b_6").Value) - Val(rsVal.Fields("fig_4_6").Value) - Val(rsVal.Fields("fig_7_6").Value) & "</BroughtFrwdBusLossSetOffDrYr>")
                sw.WriteLine("<LossFrmSpecifiedBusCF>" & Val(rsVal.Fields("fig_7_6").Value) & "</LossFrmSpecifiedBusCF>")
                sw.WriteLine("<LossFrmLifeInsBusUs115B>0</LossFrmLifeInsBusUs115B>")
                sw.WriteLine("<STCGLossCF>" & Val(rsVal.Fields("fig_t_6").Value) & "</STCGLossCF>")
                sw.WriteLine("<STCGPTILossCF>" & 0 & "</STCGPTILossCF>")
                sw.WriteLine("<TotalSTCGPTILossCF>" & Val(rsVal.Fields("fig_t_6").Value) & "</TotalSTCGPTILossCF>")
                sw.WriteLine("<LTCGLossCF>" & Val(rsVal.Fields("fig_c_6").Value) & "</LTCGLossCF>")
                sw.WriteLine("<LTCGPTILossCF>0</LTCGPTILossCF>")
                sw.WriteLine("<TotalLTCGPTILossCF>" & Val(rsVal.Fields("fig_c_6").Value) & "</TotalLTCGPTILossCF>")
                sw.WriteLine("</CarryFwdLossDetail>")
                sw.WriteLine("</LossCFFromPrev5thYearFromAY>")
            End If

            If Val(rsVal.Fields("fig_7_5").Value) <> 0 Or Val(rsVal.Fields("fig_3_5").Value) <> 0 Or Val(rsVal.Fields("fig_b_5").Value) <> 0 Or Val(rsVal.Fields("fig_4_5").Value) <> 0 Or Val(rsVal.Fields("fig_t_5").Value) <> 0 Or Val(rsVal.Fields("fig_c_5").Value) <> 0 Or Val(rsVal.Fields("fig_9_5").Value) <> 0 Then
                ' The _5 columns feed the 4th year. This is the last year block in the shorter
                ' layout, without LossFrmSpecBusCF and the race-horse element.
                sw.WriteLine("<LossCFFromPrev4thYearFromAY>")
                sw.WriteLine("<CarryFwdLossDetail>")
                sw.WriteLine("<DateOfFiling>" & mdMain.JalriviaDate(rsVal.Fields("fig_2_5").Value & "") & "</DateOfFiling>")
                sw.WriteLine("<HPLossCF>" & Val(rsVal.Fields("fig_3_5").Value) & "</HPLossCF>")
                sw.WriteLine("<HPPTILossCF>0</HPPTILossCF>")
                sw.WriteLine("<TotalHPPTILossCF>" & Val(rsVal.Fields("fig_3_5").Value) & "</TotalHPPTILossCF>")
                sw.WriteLine("<BroughtFrwrdBusLoss>" & Val(rsVal.Fields("fig_b_5").Value) - Val(rsVal.Fields("fig_4_5").Value) - Val(rsVal.Fields("fig_7_5").Value) & "</BroughtFrwrdBusLoss>")
                sw.WriteLine("<BroughtFrwdBusLossSetOffDrYr>" & Val(rsVal.Fields("fig_b_5").Value) - Val(rsVal.Fields("fig_4_5").Value) - Val(rsVal.Fields("fig_7_5").Value) & "</BroughtFrwdBusLossSetOffDrYr>")
                sw.WriteLine("<LossFrmSpecifiedBusCF>" & Val(rsVal.Fields("fig_7_5").Value) & "</LossFrmSpecifiedBusCF>")
                sw.WriteLine("<LossFrmLifeInsBusUs115B>0</LossFrmLifeInsBusUs115B>")
                sw.WriteLine("<STCGLossCF>" & Val(rsVal.Fields("fig_t_5").Value) & "</STCGLossCF>")
                sw.WriteLine("<STCGPTILossCF>" & 0 & "</STCGPTILossCF>")
                sw.WriteLine("<TotalSTCGPTILossCF>" & Val(rsVal.Fields("fig_t_5").Value) & "</TotalSTCGPTILossCF>")
                sw.WriteLine("<LTCGLossCF>" & Val(rsVal.Fields("fig_c_5").Value) & "</LTCGLossCF>")
                sw.WriteLine("<LTCGPTILossCF>0</LTCGPTILossCF>")
                sw.WriteLine("<TotalLTCGPTILossCF>" & Val(rsVal.Fields("fig_c_5").Value) & "</TotalLTCGPTILossCF>")
                sw.WriteLine("</CarryFwdLossDetail>")
                sw.WriteLine("</LossCFFromPrev4thYearFromAY>")
            End If

            If Val(rsVal.Fields("fig_7_4").Value) <> 0 Or Val(rsVal.Fields("fig_3_4").Value) <> 0 Or Val(rsVal.Fields("fig_b_4").Value) <> 0 Or Val(rsVal.Fields("fig_4_4").Value) <> 0 Or Val(rsVal.Fields("fig_t_4").Value) <> 0 Or Val(rsVal.Fields("fig_c_4").Value) <> 0 Or Val(rsVal.Fields("fig_9_4").Value) <> 0 Then
                ' From here down, the year blocks carry two elements that the older blocks lack:
                ' LossFrmSpecBusCF from fig_4 and OthSrcLossRaceHorseCF as literal 0. This block
                ' reads the _4 columns for the 3rd year.
                sw.WriteLine("<LossCFFromPrev3rdYearFromAY>")
                sw.WriteLine("<CarryFwdLossDetail>")
                sw.WriteLine("<DateOfFiling>" & mdMain.JalriviaDate(rsVal.Fields("fig_2_4").Value & "") & "</DateOfFiling>")
                sw.WriteLine("<HPLossCF>" & Val(rsVal.Fields("fig_3_4").Value) & "</HPLossCF>")
                sw.WriteLine("<HPPTILossCF>0</HPPTILossCF>")
                sw.WriteLine("<TotalHPPTILossCF>" & Val(rsVal.Fields("fig_3_4").Value) & "</TotalHPPTILossCF>")
                sw.WriteLine("<BroughtFrwrdBusLoss>" & Val(rsVal.Fields("fig_b_4").Value) - Val(rsVal.Fields("fig_4_4").Value) - Val(rsVal.Fields("fig_7_4").Value) & "</BroughtFrwrdBusLoss>")
                sw.WriteLine("<BroughtFrwdBusLossSetOffDrYr>" & Val(rsVal.Fields("fig_b_4").Value) - Val(rsVal.Fields("fig_4_4").Value) - Val(rsVal.Fields("fig_7_4").Value) & "</BroughtFrwdBusLossSetOffDrYr>")
                ' fig_4_4 is the same amount subtracted in the two business-loss elements above,
                ' so it is reported here apart from that loss. With the numbers 100000, 20000 and
                ' 5000, this element shows 20000 beside 75000.
                sw.WriteLine("<LossFrmSpecBusCF>" & Val(rsVal.Fields("fig_4_4").Value) & "</LossFrmSpecBusCF>")
                sw.WriteLine("<LossFrmSpecifiedBusCF>" & Val(rsVal.Fields("fig_7_4").Value) & "</LossFrmSpecifiedBusCF>")
                sw.WriteLine("<LossFrmLifeInsBusUs115B>0</LossFrmLifeInsBusUs115B>")
                sw.WriteLine("<STCGLossCF>" & Val(rsVal.Fields("fig_t_4").Value) & "</STCGLossCF>")
                sw.WriteLine("<STCGPTILossCF>" & 0 & "</STCGPTILossCF>")
                sw.WriteLine("<TotalSTCGPTILossCF>" & Val(rsVal.Fields("fig_t_4").Value) & "</TotalSTCGPTILossCF>")
                sw.WriteLine("<LTCGLossCF>" & Val(rsVal.Fields("fig_c_4").Value) & "</LTCGLossCF>")
                sw.WriteLine("<LTCGPTILossCF>0</LTCGPTILossCF>")
                sw.WriteLine("<TotalLTCGPTILossCF>" & Val(rsVal.Fields("fig_c_4").Value) & "</TotalLTCGPTILossCF>")
                ' The race-horse loss is never read from the row; each block that has this element
                ' writes literal 0.
                sw.WriteLine("<OthSrcLossRaceHorseCF>0</OthSrcLossRaceHorseCF>")
                sw.WriteLine("</CarryFwdLossDetail>")
                sw.WriteLine("</LossCFFromPrev3rdYearFromAY>")
            End If

            If Val(rsVal.Fields("fig_7_3").Value) <> 0 Or Val(rsVal.Fields("fig_3_3").Value) <> 0 Or Val(rsVal.Fields("fig_b_3").Value) <> 0 Or Val(rsVal.Fields("fig_4_3").Value) <> 0 Or Val(rsVal.Fields("fig_t_3").Value) <> 0 Or Val(rsVal.Fields("fig_c_3").Value) <> 0 Or Val(rsVal.Fields("fig_9_3").Value) <> 0 Then
                ' The _3 columns feed the 2nd-year block, in the longer layout.
                sw.WriteLine("<LossCFFromPrev2ndYearFromAY>")
                sw.WriteLine("<CarryFwdLossDetail>")
                sw.WriteLine("<DateOfFiling>" & mdMain.JalriviaDate(rsVal.Fields("fig_2_3").Value & "") & "</DateOfFiling>")
                sw.WriteLine("<HPLossCF>" & Val(rsVal.Fields("fig_3_3").Value) & "</HPLossCF>")
                sw.WriteLine("<HPPTILossCF>0</HPPTILossCF>")
                sw.WriteLine("<TotalHPPTILossCF>" & Val(rsVal.Fields("fig_3_3").Value) & "</TotalHPPTILossCF>")
                sw.WriteLine("<BroughtFrwrdBusLoss>" & Val(rsVal.Fields("fig_b_3").Value) - Val(rsVal.Fields("fig_4_3").Value) - Val(rsVal.Fields("fig_7_3").Value) & "</BroughtFrwrdBusLoss>")
                sw.WriteLine("<BroughtFrwdBusLossSetOffDrYr>" & Val(rsVal.Fields("fig_b_3").Value) - Val(rsVal.Fields("fig_4_3").Value) - Val(rsVal.Fields("fig_7_3").Value) & "</BroughtFrwdBusLossSetOffDrYr>")
                sw.WriteLine("<LossFrmSpecBusCF>" & Val(rsVal.Fields("fig_4_3").Value) & "</LossFrmSpecBusCF>")
                sw.WriteLine("<LossFrmSpecifiedBusCF>" & Val(rsVal.Fields("fig_7_3").Value) & "</LossFrmSpecifiedBusCF>")
                sw.WriteLine("<LossFrmLifeInsBusUs115B>0</LossFrmLifeInsBusUs115B>")
                sw.WriteLine("<STCGLossCF>" & Val(rsVal.Fields("fig_t_3").Value) & "</STCGLossCF>")
                sw.WriteLine("<STCGPTILossCF>" & 0 & "</STCGPTILossCF>")
                sw.WriteLine("<TotalSTCGPTILossCF>" & Val(rsVal.Fields("fig_t_3").Value) & "</TotalSTCGPTILossCF>")
                sw.WriteLine("<LTCGLossCF>" & Val(rsVal.Fields("fig_c_3").Value) & "</LTCGLossCF>")
                sw.WriteLine("<LTCGPTILossCF>0</LTCGPTILossCF>")
                sw.WriteLine("<TotalLTCGPTILossCF>" & Val(rsVal.Fields("fig_c_3").Value) & "</TotalLTCGPTILossCF>")
                sw.WriteLine("<OthSrcLossRaceHorseCF>0</OthSrcLossRaceHorseCF>")
                sw.WriteLine("</CarryFwdLossDetail>")
                sw.WriteLine("</LossCFFromPrev2ndYearFromAY>")
            End If

            If Val(rsVal.Fields("fig_7_2").Value) <> 0 Or Val(rsVal.Fields("fig_3_2").Value) <> 0 Or Val(rsVal.Fields("fig_b_2").Value) <> 0 Or Val(rsVal.Fields("fig_4_2").Value) <> 0 Or Val(rsVal.Fields("fig_t_2").Value) <> 0 Or Val(rsVal.Fields("fig_c_2").Value) <> 0 Or Val(rsVal.Fields("fig_9_2").Value) <> 0 Then
                ' The _2 columns feed the block for the year just before the assessment year.
                sw.WriteLine("<LossCFFromPrevYrToAY>")
                sw.WriteLine("<CarryFwdLossDetail>")
                sw.WriteLine("<DateOfFiling>" & mdMain.JalriviaDate(rsVal.Fields("fig_2_2").Value & "") & "</DateOfFiling>")
                sw.WriteLine("<HPLossCF>" & Val(rsVal.Fields("fig_3_2").Value) & "</HPLossCF>")
                sw.WriteLine("<HPPTILossCF>0</HPPTILossCF>")
                sw.WriteLine("<TotalHPPTILossCF>" & Val(rsVal.Fields("fig_3_2").Value) & "</TotalHPPTILossCF>")
                sw.WriteLine("<BroughtFrwrdBusLoss>" & Val(rsVal.Fields("fig_b_2").Value) - Val(rsVal.Fields("fig_4_2").Value) - Val(rsVal.Fields("fig_7_2").Value) & "</BroughtFrwrdBusLoss>")
                sw.WriteLine("<BroughtFrwdBusLossSetOffDrYr>" & Val(rsVal.Fields("fig_b_2").Value) - Val(rsVal.Fields("fig_4_2").Value) - Val(rsVal.Fields("fig_7_2").Value) & "</BroughtFrwdBusLossSetOffDrYr>")
                sw.WriteLine("<LossFrmSpecBusCF>" & Val(rsVal.Fields("fig_4_2").Value) & "</LossFrmSpecBusCF>")
                sw.WriteLine("<LossFrmSpecifiedBusCF>" & Val(rsVal.Fields("fig_7_2").Value) & "</LossFrmSpecifiedBusCF>")
                sw.WriteLine("<LossFrmLifeInsBusUs115B>0</LossFrmLifeInsBusUs115B>")
                sw.WriteLine("<STCGLossCF>" & Val(rsVal.Fields("fig_t_2").Value) & "</STCGLossCF>")
                sw.WriteLine("<STCGPTILossCF>" & 0 & "</STCGPTILossCF>")
                sw.WriteLine("<TotalSTCGPTILossCF>" & Val(rsVal.Fields("fig_t_2").Value) & "</TotalSTCGPTILossCF>")
                sw.WriteLine("<LTCGLossCF>" & Val(rsVal.Fields("fig_c_2").Value) & "</LTCGLossCF>")
                sw.WriteLine("<LTCGPTILossCF>0</LTCGPTILossCF>")
                sw.WriteLine("<TotalLTCGPTILossCF>" & Val(rsVal.Fields("fig_c_2").Value) & "</TotalLTCGPTILossCF>")
                sw.WriteLine("<OthSrcLossRaceHorseCF>0</OthSrcLossRaceHorseCF>")
                sw.WriteLine("</CarryFwdLossDetail>")
                sw.WriteLine("</LossCFFromPrevYrToAY>")
            End If

            If Val(rsVal.Fields("fig_7_1").Value) <> 0 Or Val(rsVal.Fields("fig_3_1").Value) <> 0 Or Val(rsVal.Fields("fig_b_1").Value) <> 0 Or Val(rsVal.Fields("fig_4_1").Value) <> 0 Or Val(rsVal.Fields("fig_t_1").Value) <> 0 Or Val(rsVal.Fields("fig_c_1").Value) <> 0 Or Val(rsVal.Fields("fig_9_1").Value) <> 0 Then
                ' The _1 columns feed the current assessment year block, which is the last
                ' optional block.
                sw.WriteLine("<LossCFCurrentAssmntYear>")
                sw.WriteLine("<CarryFwdLossDetail>")
                sw.WriteLine("<DateOfFiling>" & mdMain.JalriviaDate(rsVal.Fields("fig_2_1").Value & "") & "</DateOfFiling>")
                sw.WriteLine("<HPLossCF>" & Val(rsVal.Fields("fig_3_1").Value) & "</HPLossCF>")
                sw.WriteLine("<HPPTILossCF>0</HPPTILossCF>")
                sw.WriteLine("<TotalHPPTILossCF>" & Val(rsVal.Fields("fig_3_1").Value) & "</TotalHPPTILossCF>")
                sw.WriteLine("<BroughtFrwrdBusLoss>" & Val(rsVal.Fields("fig_b_1").Value) - Val(rsVal.Fields("fig_4_1").Value) - Val(rsVal.Fields("fig_7_1").Value) & "</BroughtFrwrdBusLoss>")
                sw.WriteLine("<BroughtFrwdBusLossSetOffDrYr>" & Val(rsVal.Fields("fig_b_1").Value) - Val(rsVal.Fields("fig_4_1").Value) - Val(rsVal.Fields("fig_7_1").Value) & "</BroughtFrwdBusLossSetOffDrYr>")
                sw.WriteLine("<LossFrmSpecBusCF>" & Val(rsVal.Fields("fig_4_1").Value) & "</LossFrmSpecBusCF>")
                sw.WriteLine("<LossFrmSpecifiedBusCF>" & Val(rsVal.Fields("fig_7_1").Value) & "</LossFrmSpecifiedBusCF>")
                sw.WriteLine("<LossFrmLifeInsBusUs115B>0</LossFrmLifeInsBusUs115B>")
                sw.WriteLine("<STCGLossCF>" & Val(rsVal.Fields("fig_t_1").Value) & "</STCGLossCF>")
                sw.WriteLine("<STCGPTILossCF>" & 0 & "</STCGPTILossCF>")
                sw.WriteLine("<TotalSTCGPTILossCF>" & Val(rsVal.Fields("fig_t_1").Value) & "</TotalSTCGPTILossCF>")
                sw.WriteLine("<LTCGLossCF>" & Val(rsVal.Fields("fig_c_1").Value) & "</LTCGLossCF>")
                sw.WriteLine("<LTCGPTILossCF>0</LTCGPTILossCF>")
                sw.WriteLine("<TotalLTCGPTILossCF>" & Val(rsVal.Fields("fig_c_1").Value) & "</TotalLTCGPTILossCF>")
                sw.WriteLine("<OthSrcLossRaceHorseCF>0</OthSrcLossRaceHorseCF>")
                sw.WriteLine("</CarryFwdLossDetail>")
                sw.WriteLine("</LossCFCurrentAssmntYear>")
            End If

            ' The summary blocks from here on are written unconditionally once a row exists, even
            ' when every figure is zero. This block and BalanceAvlTotalOfEarlierYr below read the
            ' same _tot columns, so the two always match.
            sw.WriteLine("<TotalOfBFLossesEarlierYrs>")
            sw.WriteLine("<LossSummaryDetail>")
            sw.WriteLine("<TotalHPPTILossCF>" & Val(rsVal.Fields("fig_3_tot").Value) & "</TotalHPPTILossCF>")
            ' The total business loss uses the same rule as the year blocks. For example,
            ' fig_b_tot 300000 less fig_4_tot 50000 less fig_7_tot 10000 writes 240000. The _tot
            ' columns are read as stored, not summed from the year blocks written above.
            sw.WriteLine("<BroughtFrwdBusLossSetOffDrYr>" & Val(rsVal.Fields("fig_b_tot").Value) - Val(rsVal.Fields("fig_4_tot").Value) - Val(rsVal.Fields("fig_7_tot").Value) & "</BroughtFrwdBusLossSetOffDrYr>")
            sw.WriteLine("<LossFrmSpecBusCF>" & Val(rsVal.Fields("fig_4_tot").Value) & "</LossFrmSpecBusCF>")
            sw.WriteLine("<LossFrmSpecifiedBusCF>" & Val(rsVal.Fields("fig_7_tot").Value) & "</LossFrmSpecifiedBusCF>")
            sw.WriteLine("<LossFrmLifeInsBusUs115B>0</LossFrmLifeInsBusUs115B>")
            ' Capital-gain totals come straight from the _tot columns, with no PTI part added.
            sw.WriteLine("<TotalSTCGPTILossCF>" & Val(rsVal.Fields("fig_t_tot").Value) & "</TotalSTCGPTILossCF>")
            sw.WriteLine("<TotalLTCGPTILossCF>" & Val(rsVal.Fields("fig_c_tot").Value) & "</TotalLTCGPTILossCF>")
            sw.WriteLine("<OthSrcLossRaceHorseCF>0</OthSrcLossRaceHorseCF>")
            sw.WriteLine("</LossSummaryDetail>")
            sw.WriteLine("</TotalOfBFLossesEarlierYrs>")

            ' The unit-holder distribution is not taken from the row; each of its four elements is
            ' a literal 0. This block also carries no business-loss elements.
            sw.WriteLine("<LossDistributedUnitHolder>")
            sw.WriteLine("<LossSummaryDetail>")
            sw.WriteLine("<TotalHPPTILossCF>0</TotalHPPTILossCF>")
            sw.WriteLine("<TotalSTCGPTILossCF>0</TotalSTCGPTILossCF>")
            sw.WriteLine("<TotalLTCGPTILossCF>0</TotalLTCGPTILossCF>")
            sw.WriteLine("<OthSrcLossRaceHorseCF>0</OthSrcLossRaceHorseCF>")
            sw.WriteLine("</LossSummaryDetail>")
            sw.WriteLine("</LossDistributedUnitHolder>")

            ' Repeats the earlier-years totals block element for element, from the same _tot
            ' columns.
            sw.WriteLine("<BalanceAvlTotalOfEarlierYr>")
            sw.WriteLine("<LossSummaryDetail>")
            sw.WriteLine("<TotalHPPTILossCF>" & Val(rsVal.Fields("fig_3_tot").Value) & "</TotalHPPTILossCF>")
            sw.WriteLine("<BroughtFrwdBusLossSetOffDrYr>" & Val(rsVal.Fields("fig_b_tot").Value) - Val(rsVal.Fields("fig_4_tot").Value) - Val(rsVal.Fields("fig_7_tot").Value) & "</BroughtFrwdBusLossSetOffDrYr>")
            sw.WriteLine("<LossFrmSpecBusCF>" & Val(rsVal.Fields("fig_4_tot").Value) & "</LossFrmSpecBusCF>")
            sw.WriteLine("<LossFrmSpecifiedBusCF>" & Val(rsVal.Fields("fig_7_tot").Value) & "</LossFrmSpecifiedBusCF>")
            sw.WriteLine("<LossFrmLifeInsBusUs115B>0</LossFrmLifeInsBusUs115B>")
            sw.WriteLine("<TotalSTCGPTILossCF>" & Val(rsVal.Fields("fig_t_tot").Value) & "</TotalSTCGPTILossCF>")
            sw.WriteLine("<TotalLTCGPTILossCF>" & Val(rsVal.Fields("fig_c_tot").Value) & "</TotalLTCGPTILossCF>")
            sw.WriteLine("<OthSrcLossRaceHorseCF>0</OthSrcLossRaceHorseCF>")
            sw.WriteLine("</LossSummaryDetail>")
            sw.WriteLine("</BalanceAvlTotalOfEarlierYr>")

            ' The set-off amounts come from the _SET columns, and the business loss is again fig_b
            ' less fig_4 less fig_7.
            sw.WriteLine("<AdjTotBFLossInBFLA>")
            sw.WriteLine("<LossSummaryDetail>")
            sw.WriteLine("<TotalHPPTILossCF>" & Val(rsVal.Fields("fig_3_SET").Value) & "</TotalHPPTILossCF>")
            sw.WriteLine("<BroughtFrwdBusLossSetOffDrYr>" & Val(rsVal.Fields("fig_b_SET").Value) - Val(rsVal.Fields("fig_4_SET").Value) - Val(rsVal.Fields("fig_7_SET").Value) & "</BroughtFrwdBusLossSetOffDrYr>")
            sw.WriteLine("<LossFrmSpecBusCF>" & Val(rsVal.Fields("fig_4_SET").Value) & "</LossFrmSpecBusCF>")
            ' ADO looks up field names without regard to case, so fig_7_set names the same column
            ' as the fig_7_SET read two lines above.
            sw.WriteLine("<LossFrmSpecifiedBusCF>" & Val(rsVal.Fields("fig_7_set").Value) & "</LossFrmSpecifiedBusCF>")
            sw.WriteLine("<LossFrmLifeInsBusUs115B>0</LossFrmLifeInsBusUs115B>")
            sw.WriteLine("<TotalSTCGPTILossCF>" & Val(rsVal.Fields("fig_t_SET").Value) & "</TotalSTCGPTILossCF>")
            sw.WriteLine("<TotalLTCGPTILossCF>" & Val(rsVal.Fields("fig_c_SET").Value) & "</TotalLTCGPTILossCF>")
            sw.WriteLine("<OthSrcLossRaceHorseCF>0</OthSrcLossRaceHorseCF>")
            sw.WriteLine("</LossSummaryDetail>")
            sw.WriteLine("</AdjTotBFLossInBFLA>")

            ' The current-year loss reads suffix _8, which no year block uses. The year blocks
            ' take their figures from suffix _1 instead.
            sw.WriteLine("<CurrentAYloss>")
            sw.WriteLine("<LossSummaryDetail>")
            sw.WriteLine("<TotalHPPTILossCF>" & Val(rsVal.Fields("fig_3_8").Value) & "</TotalHPPTILossCF>")
            ' For example, fig_b_8 40000, fig_4_8 0 and fig_7_8 0 write 40000, and a non-zero
            ' fig_4_8 or fig_7_8 moves that part into the two elements below.
            sw.WriteLine("<BroughtFrwdBusLossSetOffDrYr>" & Val(rsVal.Fields("fig_b_8").Value) - Val(rsVal.Fields("fig_4_8").Value) - Val(rsVal.Fields("fig_7_8").Value) & "</BroughtFrwdBusLossSetOffDrYr>")
            sw.WriteLine("<LossFrmSpecBusCF>" & Val(rsVal.Fields("fig_4_8").Value) & "</LossFrmSpecBusCF>")
            sw.WriteLine("<LossFrmSpecifiedBusCF>" & Val(rsVal.Fields("fig_7_8").Value) & "</LossFrmSpecifiedBusCF>")
            sw.WriteLine("<LossFrmLifeInsBusUs115B>0</LossFrmLifeInsBusUs115B>")
            sw.WriteLine("<TotalSTCGPTILossCF>" & Val(rsVal.Fields("fig_t_8").Value) & "</TotalSTCGPTILossCF>")
            sw.WriteLine("<TotalLTCGPTILossCF>" & Val(rsVal.Fields("fig_c_8").Value) & "</TotalLTCGPTILossCF>")
            sw.WriteLine("<OthSrcLossRaceHorseCF>0</OthSrcLossRaceHorseCF>")
            sw.WriteLine("</LossSummaryDetail>")
            sw.WriteLine("</CurrentAYloss>")

            ' The amounts carried forward come from the _cf columns as stored. They are not
            ' computed here from the totals, set-off and current-year blocks above, so any
            ' agreement between them depends on what the row holds.
            sw.WriteLine("<TotalLossCFSummary>")
            sw.WriteLine("<LossSummaryDetail>")
            sw.WriteLine("<TotalHPPTILossCF>" & Val(rsVal.Fields("fig_3_cf").Value) & "</TotalHPPTILossCF>")
            ' The same three-way business-loss difference, applied to the _cf columns.
            sw.WriteLine("<BroughtFrwdBusLossSetOffDrYr>" & Val(rsVal.Fields("fig_b_cf").Value) - Val(rsVal.Fields("fig_4_cf").Value) - Val(rsVal.Fields("fig_7_cf").Value) & "</BroughtFrwdBusLossSetOffDrYr>")
            sw.WriteLine("<LossFrmSpecBusCF>" & Val(rsVal.Fields("fig_4_cf").Value) & "</LossFrmSpecBusCF>")
            sw.WriteLine("<LossFrmSpecifiedBusCF>" & Val(rsVal.Fields("fig_7_cf").Value) & "</LossFrmSpecifiedBusCF>")
            sw.WriteLine("<LossFrmLifeInsBusUs115B>0</LossFrmLifeInsBusUs115B>")
            sw.WriteLine("<TotalSTCGPTILossCF>" & Val(rsVal.Fields("fig_t_cf").Value) & "</TotalSTCGPTILossCF>")
            sw.WriteLine("<TotalLTCGPTILossCF>" & Val(rsVal.Fields("fig_c_cf").Value) & "</TotalLTCGPTILossCF>")
            sw.WriteLine("<OthSrcLossRaceHorseCF>0</OthSrcLossRaceHorseCF>")
            sw.WriteLine("</LossSummaryDetail>")
            sw.WriteLine("</TotalLossCFSummary>")

            ' The current-year unit-holder block mirrors the earlier one, with four literal zeros.
            sw.WriteLine("<CurrentYearDistrUnitHolder>")
            sw.WriteLine("<LossSummaryDetail>")
            sw.WriteLine("<TotalHPPTILossCF>0</TotalHPPTILossCF>")
            sw.WriteLine("<TotalSTCGPTILossCF>0</TotalSTCGPTILossCF>")
            sw.WriteLine("<TotalLTCGPTILossCF>0</TotalLTCGPTILossCF>")
            sw.WriteLine("<OthSrcLossRaceHorseCF>0</OthSrcLossRaceHorseCF>")
            sw.WriteLine("</LossSummaryDetail>")
            sw.WriteLine("</CurrentYearDistrUnitHolder>")

            ' The closing tag sits in the same RecordCount branch as the opening tag, so the
            ' appended text is either a complete ScheduleCFL element or nothing.
            sw.WriteLine("</ScheduleCFL>")
        End If
        Finally
        ' If Open threw, the recordset is still closed, so only the writer is closed here. The
        ' exception then leaves the method after this block, because there is no Catch.
        If rsVal.State <> ADODB.ObjectStateEnum.adStateClosed Then rsVal.Close()
        ' Only this method's reference to the recordset is dropped. The shared connection
        ' mdMain.con is left open for other callers.
        rsVal = Nothing
        ' Closing the writer flushes the XML text and closes fsFile. This runs on success, on an
        ' empty result and on an error alike, so the file is never left open by this method.
        sw.Close()
        End Try
    End Sub
End Class
