' Generates an XML file from loaded data and then rewrites it in place at the chosen path. The
' browse handler stores that path in ClientPath, and the Generate handler writes the dataset
' there. A fixed chain of passes then edits the file. Each pass shown reads ClientPath line by
' line into a "_Dup" side file, copies the side file back over ClientPath and deletes it. The
' passes must run in order, because each one reads what the one before it left. The same form also
' animates its icon on a timer and holds a helper that reorders day-first date strings.
Option Strict Off
Option Explicit On

Imports ADODB
Imports System.IO
Partial Public Class frmxmlform1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' This is the last pass of the generate chain. It copies every line into the side file,
    ''' changing "special_rates" to "special_rate", and then swaps the side file in for the
    ''' original. Opening and closing tags both contain the text, so both are renamed.
    ''' </summary>
    Private Sub edfun21()
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim objf As FileStream = New FileStream(ClientPath + "_Dup", FileMode.Append)
        Dim objw As StreamWriter = New StreamWriter(objf)
        Dim objr As StreamReader = New StreamReader(fs)
        Dim strin As String
        Dim fff1 As FileInfo
        Dim ff11 As FileInfo
        Do While objr.Peek > -1
            strin = objr.ReadLine
            ' InStr ignores case here, but Replace uses its default binary comparison. So only the
            ' exact lowercase spelling is rewritten, and other spellings pass through unchanged.
            If InStr(strin, "special_rates", CompareMethod.Text) <> 0 Then
                strin = Replace(strin, "special_rates", "special_rate")
            End If
            objw.WriteLine(strin)
        Loop
        ' Both streams are closed before the copy, so the side file is flushed and the original is
        ' no longer held open when CopyTo overwrites it.
        objr.Close()
        objw.Close()
        fff1 = New FileInfo(ClientPath + "_Dup")
        ff11 = fff1.CopyTo(ClientPath, True)
        fff1.Delete()
    End Sub
    ''' <summary>
    ''' Rewrites the freshly written dataset XML into the side file. It drops the root wrapper
    ''' lines, turns the declaration into a comment and cuts midnight times off values. It also
    ''' drops fixed numbers of lines in and after the first occurrence of nine named sections. All
    ''' matching is on whole lines, so it depends on the one-element-per-line layout that WriteXml
    ''' gives just before this runs.
    ''' </summary>
    Private Sub RemoveRows_Xml()
        Dim objf1 As FileStream = New FileStream(ClientPath, FileMode.Open)
        Dim ff1 As FileInfo
        ff1 = New FileInfo(ClientPath + "_Dup")
        Dim dbret As Boolean = True
        ' A leftover side file must be deleted here because CreateNew throws if it already exists.
        If ff1.Exists Then
            ff1.Delete()
        End If
        Dim objf As FileStream = New FileStream(ClientPath + "_Dup", FileMode.CreateNew)
        ' Each section has two pairs of state. The detail flag and count drop lines after the
        ' opening tag, and the end flag and count drop lines starting at the closing tag. No flag
        ' is ever reset, so only the first occurrence of each tag has any effect.
        Dim FBT_detailFlag, AFBT_detailFlag, FBTSA_detailFlag, tcsdetails_flag As Boolean
        Dim dedtcurloss_flag, capitalgain_flag, incomefromhousedetails_flag As Boolean
        Dim dep3_flag, tdsdetails_flag As Boolean
        Dim FBT_endFlag, AFBT_endFlag, FBTSA_endFlag, tcsdetails_endFlag As Boolean
        Dim dedtcurloss_endFlag, capitalgain_endFlag, incomefromhouse_endFlag As Boolean
        Dim dep3_endFlag, tdsdetails_endFlag As Boolean
        Dim objw As StreamWriter = New StreamWriter(objf)
        Dim objr As StreamReader = New StreamReader(objf1)
        Dim strin As String
        Dim FBT_LineCount, AFBT_LineCount, FBTSA_LineCount, tcsdetails_count As Double
        Dim dedtcurloss_count, capitalgain_cnt, incomefromhousedetails_cnt As Double
        Dim dep3_cnt, tdsdetails_cnt, tdsdetails1_cnt As Double
        Dim FBTCount, AdvanceCount, FBTSAtax_count, tcsdetails1_cnt As Double
        Dim bflcfl_cnt, incomehouse_cnt, capital_cnt, dep3_cnt1 As Double
        While objr.Peek > -1
            strin = objr.ReadLine
            ' The comparison is exact, with no Trim, so a root line is dropped only when it has no
            ' leading or trailing spaces.
            If Not (strin = "<NewDataSet>" Or strin = "</NewDataSet>") Then
                'changed version in xml file
                If (InStr(strin, "xml version", CompareMethod.Text)) Then
                    ' For example, <?xml version="1.0" standalone="yes"?> becomes <!--xml schema
                    ' version="1.0.4" standalone="yes"-->. The line then goes through the checks
                    ' below and is written by the final branch unless a countdown is active.
                    strin = Replace(strin, "<?", "<!--")
                    strin = Replace(strin, "?>", "-->")
                    strin = Replace(strin, "1.0", "1.0.4")
                    strin = Replace(strin, "xml", "xml schema")
                End If
                'removing T00:00:00 from dates
                If (InStr(strin, "T00:00:00", CompareMethod.Text)) Then
                    Dim Temp, Temp11 As Integer
                    ' Removes the text from the first "T00:" up to the next "<". If "T00:" starts
                    ' at 15 and the next "<" is at 30, characters 15 to 29 are removed and the
                    ' closing tag stays. Such lines are written at once and do not advance any
                    ' skip count, so they survive even inside a section being skipped.
                    Temp = InStr(strin, "T00:", CompareMethod.Text)
                    Temp11 = InStr(Temp, strin, "<", CompareMethod.Text)
                    strin = Mid(strin, 1, Temp - 1) + Mid(strin, Temp11)
                    objw.WriteLine(strin)
                ElseIf (FBT_detailFlag = True And FBT_LineCount <= 6) Then
                    FBT_LineCount = FBT_LineCount + 1
                ElseIf (AFBT_detailFlag = True And AFBT_LineCount <= 5) Then
                    AFBT_LineCount = AFBT_LineCount + 1
                ElseIf (FBTSA_detailFlag = True And FBTSA_LineCount <= 1) Then
                    FBTSA_LineCount = FBTSA_LineCount + 1
                ElseIf (tcsdetails_flag = True And tcsdetails_count <= 2) Then
                    tcsdetails_count = tcsdetails_count + 1
                ElseIf (tdsdetails_flag = True And tdsdetails_cnt <= 2) Then
                    tdsdetails_cnt = tdsdetails_cnt + 1
                ElseIf (dedtcurloss_flag = True And dedtcurloss_count <= 21) Then
                    dedtcurloss_count = dedtcurloss_count + 1
                ElseIf (incomefromhousedetails_flag = True And incomefromhousedetails_cnt <= 10) Then
                    incomefromhousedetails_cnt = incomefromhousedetails_cnt + 1
                ElseIf (capitalgain_flag = True And capitalgain_cnt <= 2) Then
                    capitalgain_cnt = capitalgain_cnt + 1
                ElseIf (dep3_flag = True And dep3_cnt <= 10) Then
                    dep3_cnt = dep3_cnt + 1
                Else
                    ' A closing tag starts its countdown here, before the checks below. So the
                    ' closing tag line itself is dropped (count 1 to 2), along with the next line
                    ' that reaches this branch (count 2 to 3).
                    If (FBT_endFlag = False And Trim(strin) = "</FBT_details>") Then
                        FBT_endFlag = True
                        FBTCount = 1
                    End If
                    If (AFBT_endFlag = False And Trim(strin) = "</advance_FBT_details>") Then
                        AFBT_endFlag = True
                        AdvanceCount = 1
                    End If
                    If (FBTSA_endFlag = False And Trim(strin) = "</FBT_SATax_details>") Then
                        FBTSA_endFlag = True
                        FBTSAtax_count = 1
                    End If
                    If (tcsdetails_endFlag = False And Trim(strin) = "</tcsdetails1>") Then
                        tcsdetails_endFlag = True
                        tcsdetails1_cnt = 1
                    End If
                    If (tdsdetails_endFlag = False And Trim(strin) = "</tdsdetails1>") Then
                        tdsdetails_endFlag = True
                        tdsdetails1_cnt = 1
                    End If
                    If (dedtcurloss_endFlag = False And Trim(strin) = "</bf_cf_losses_yr>") Then
                        dedtcurloss_endFlag = True
                        bflcfl_cnt = 1
                    End If
                    If (incomefromhouse_endFlag = False And Trim(strin) = "</incomefromhousedetails>") Then
                        incomefromhouse_endFlag = True
                        incomehouse_cnt = 1
                    End If
                    If (capitalgain_endFlag = False And Trim(strin) = "</capitalgain>") Then
                        capitalgain_endFlag = True
                        capital_cnt = 1
                    End If
                    If (dep3_endFlag = False And Trim(strin) = "</depreciation_Sch3>") Then
                        dep3_endFlag = True
                        dep3_cnt1 = 1
                    End If
                    If (FBT_endFlag = True And FBTCount <= 2) Then
                        FBTCount = FBTCount + 1
                    ElseIf (AFBT_endFlag = True And AdvanceCount <= 2) Then
                        AdvanceCount = AdvanceCount + 1
                    ElseIf (FBTSA_endFlag = True And FBTSAtax_count <= 2) Then
                        FBTSAtax_count = FBTSAtax_count + 1
                    ElseIf (tcsdetails_endFlag = True And tcsdetails1_cnt <= 2) Then
                        tcsdetails1_cnt = tcsdetails1_cnt + 1
                    ElseIf (tdsdetails_endFlag = True And tdsdetails1_cnt <= 2) Then
                        tdsdetails1_cnt = tdsdetails1_cnt + 1
                    ElseIf (dedtcurloss_endFlag = True And bflcfl_cnt <= 2) Then
                        bflcfl_cnt = bflcfl_cnt + 1
                    ElseIf (incomefromhouse_endFlag = True And incomehouse_cnt <= 2) Then
                        incomehouse_cnt = incomehouse_cnt + 1
                    ElseIf (capitalgain_endFlag = True And capital_cnt <= 2) Then
                        capital_cnt = capital_cnt + 1
                    ElseIf (dep3_endFlag = True And dep3_cnt1 <= 2) Then
                        dep3_cnt1 = dep3_cnt1 + 1
                    Else
                        ' Opening tags are detected only after they are written. The tag therefore
                        ' stays in the output, and its skip window starts on the following line.
                        objw.WriteLine(strin)
                        If (FBT_detailFlag = False And Trim(strin) = "<FBT_details>") Then
                            FBT_detailFlag = True
                            FBT_LineCount = 1
                        End If
                        If (AFBT_detailFlag = False And Trim(strin) = "<advance_FBT_details>") Then
                            AFBT_detailFlag = True
                            AFBT_LineCount = 1
                        End If
                        If (FBTSA_detailFlag = False And Trim(strin) = "<FBT_SATax_details>") Then
                            FBTSA_detailFlag = True
                            FBTSA_LineCount = 1
                        End If
                        If (tcsdetails_flag = False And Trim(strin) = "<tcsdetails1>") Then
                            tcsdetails_flag = True
                            tcsdetails_count = 1
                        End If
                        If (tdsdetails_flag = False And Trim(strin) = "<tdsdetails1>") Then
                            tdsdetails_flag = True
                            tdsdetails_cnt = 1
                        End If
                        If (dedtcurloss_flag = False And Trim(strin) = "<bf_cf_losses_yr>") Then
                            dedtcurloss_flag = True
                            dedtcurloss_count = 1
                        End If
                        If (incomefromhousedetails_flag = False And Trim(strin) = "<incomefromhousedetails>") Then
                            incomefromhousedetails_flag = True
                            incomefromhousedetails_cnt = 1
                        End If
                        If (capitalgain_flag = False And Trim(strin) = "<capitalgain>") Then
                            capitalgain_flag = True
                            capitalgain_cnt = 1
                        End If
                        If (dep3_flag = False And Trim(strin) = "<depreciation_Sch3>") Then
                            dep3_flag = True
                            dep3_cnt = 1
                        End If
                    End If
                End If
            End If

        End While
        ' The reader is closed before CopyTo overwrites ClientPath. The side file is then deleted,
        ' so the next pass does not find a leftover copy.
        objr.Close()
        objw.Close()
        Dim ff12 As FileInfo
        ff12 = ff1.CopyTo(ClientPath, True)
        ff1.Delete()
    End Sub
	''' <summary>
	''' Picks the output path with a save dialog and stores it in ClientPath, the file every
	''' generate pass rewrites. Cancelling keeps the previous path.
	''' </summary>
	Private Sub cmdBrowse2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowse2.Click
        SFD.Filter = "Xml Files(*.xml)|*.xml"
        SFD.DefaultExt = ".Xml"
        SFD.FileName = "Form1.xml"
		Dim dlgResult As DialogResult = SFD.ShowDialog()
		If dlgResult = DialogResult.OK Then
			ClientPath = SFD.FileName
			txtXML.Text = Trim(ClientPath)
		End If
	End Sub
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' Runs only when a path has been entered. Output is produced only if LoadData leaves MainFlag
    ''' at 1. The dataset is written first, and every later step edits that file, so RemoveRows_Xml
    ''' must stay directly after WriteXml while the line layout is unchanged.
    ''' </summary>
    Private Sub cmdGenerate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGenerate.Click
		If Trim(txtXML.Text) = "" Then
			MsgBox("Please select the XML File Path", MsgBoxStyle.OKOnly + MsgBoxStyle.Information, "XML Generator")
			txtXML.Focus()
			Exit Sub
		End If
		Me.Cursor = Cursors.WaitCursor
		GetDatabasePath()
		GetGlDrive()
		GetGlCode()
		LoadData()
		' Both outcomes reach the End statement after this block, which stops the whole
		' application. Only the empty-path check above returns with the form still open.
		If MainFlag = 1 Then
			ds.WriteXml(ClientPath)
			RemoveRows_Xml()
			EditXmlFile()
			edfun()
            edfun1()
            ' retFlag chooses which of two passes runs at this point in the chain. The steps
            ' around it run in the same order either way.
            If retFlag = 1 Then
                edfun5()
            Else
			    edfun2()
            End If
            edfun6()
			edfun7()
			edfun8()
            edfun3()
            edfun4()
			edfun9()
			edfun10()
            edfun11()
            edfun12()
			edfun21()
			Me.Cursor = Cursors.Default
			MsgBox("XMl File has been created at " & ClientPath, MsgBoxStyle.OKOnly + MsgBoxStyle.Information, "XML Generator")
		Else
			Me.Cursor = Cursors.Default
			MsgBox("Record does not exist", MsgBoxStyle.OKOnly + MsgBoxStyle.Information, "XML Generator")
		End If
		End
	End Sub
	''' <summary>
	''' Steps the form icon from icon1 through icon4, using Tag as the current step. Any Tag other
	''' than "1" to "3", including an unset Tag, restarts at icon1.
	''' </summary>
	Private Sub tmr_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmr.Tick
		If Me.Tag = "1" Then
			Me.Icon = icon2
			Me.Tag = "2"
		ElseIf Me.Tag = "2" Then 
			Me.Icon = icon3
			Me.Tag = "3"
		ElseIf Me.Tag = "3" Then 
			Me.Icon = icon4
			Me.Tag = "4"
		Else
			Me.Icon = icon1
			Me.Tag = "1"
		End If
	End Sub
	''' <summary>
	''' Turns a day-first string into year-month-day. Characters 1 to 2 are the day, 4 to 5 the
	''' month, and everything from 7 on is the year, so "ab/cd/45" gives "1945-cd-ab". A two-digit
	''' year uses a pivot: "00" gives 2000, 31 to 99 give 19xx and 01 to 30 give 20xx. Longer years
	''' are kept as they are. An empty input returns Nothing, the function's default value.
	''' </summary>
	Private Function JalriviaDate(ByVal TempDate As String) As String
		If TempDate <> "" Then
            Dim TmpDate1 As Object
			If Len(Mid(TempDate, 7)) = 2 Then
				If Trim(Mid(TempDate, 7)) = "00" Then
					TmpDate1 = "2000"
				ElseIf Val(Mid(TempDate, 7)) > 30 Then 
					TmpDate1 = "19" & Mid(TempDate, 7)
				ElseIf Val(Mid(TempDate, 7)) > 0 And Val(Mid(TempDate, 7)) <= 30 Then 
					TmpDate1 = "20" & Mid(TempDate, 7)
				End If
			Else
				TmpDate1 = Mid(TempDate, 7)
			End If
			
			JalriviaDate = CStr(TmpDate1 & "-" & Mid(TempDate, 4, 2) & "-" & Mid(TempDate, 1, 2))
		End If
	End Function
    ''' <summary>
    ''' Marks each typed character as handled so it never reaches the box, leaving the path to come
    ''' from the save dialog.
    ''' </summary>
    Private Sub txtXML_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtXML.KeyPress
        e.Handled = True
    End Sub
    Private Sub SFD_FileOk(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles SFD.FileOk
    End Sub
End Class
