' Builds an XML export from a shared dataset and then reshapes the written file through a chain of
' line-based text passes. FillSchedule25 copies TDS rows from the ret_taxes table into two dataset
' tables. The browse button stores the target path in ClientPath. Generate writes the dataset with
' WriteXml, then RemoveRows_Xml rewrites that file in place. EditXmlFile starts a fresh "_Dup"
' companion file with the head of the file, edfun1 to edfun5 each reread the whole file and append
' one tag-bounded section to "_Dup", and edfun6 appends a last section and copies "_Dup" back over
' the target, so the passes must run in that order.
Imports ADODB
Imports System.IO

Partial Public Class frmForm2
    Inherits System.Windows.Forms.Form

#Region "Shared Variables"

    ''' <summary>
    ''' Target XML path chosen in the save dialog; every pass below reads it and writes its "_Dup"
    ''' companion next to it.
    ''' </summary>
    Private ClientPath As String
    ''' <summary>
    ''' The four icons the timer rotates through, in the order icon1, icon2, icon3, icon4.
    ''' </summary>
    Private icon3, icon4, icon2, icon1 As System.Drawing.Icon
    ''' <summary>
    ''' Generation writes and reshapes the file only when this equals 1; any other value leads to
    ''' the "Record does not exist" message.
    ''' </summary>
    Private MainFlag As Integer
    ''' <summary>
    ''' Stream that each pass reopens on ClientPath; closing the StreamReader built on it releases
    ''' the file so the next pass can open it again.
    ''' </summary>
    Private fs As FileStream
    ''' <summary>
    ''' Shows the chosen path; typed keys are swallowed, so it changes only through the browse
    ''' dialog.
    ''' </summary>
    Friend WithEvents txtXML As System.Windows.Forms.TextBox
    Friend WithEvents SFD As System.Windows.Forms.SaveFileDialog

#End Region

#Region "Fill Schedule"

    ''' <summary>
    ''' Reads the TDS rows for the current Glcode in Srno order and copies each one into
    ''' tdsdetail216A. While handling the first record only, it also adds two header rows to
    ''' tdsdetails216AA, with ids 25 and 26 and both under formno2_Id 67, each taking its totals
    ''' from that first record. With no matching rows nothing is added.
    ''' </summary>
    Private Sub FillSchedule25()
        Dim rsft As New Recordset
        ' i stays 0 until the first record has been handled, so the two header rows are added once
        ' per call.
        Dim i As Short
        ' Single quotes in Glcode are doubled so the SQL literal stays intact; the static cursor
        ' makes RecordCount known before the loop starts.
        rsft.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode & ""), "'", "''") & "' and D_type='TDS' order by Srno", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)

        Dim ConttblMD As System.Data.DataTable
        Dim CurrtblMD As System.Data.DataTable
        Dim drMD As System.Data.DataRow

        CurrtblMD = New System.Data.DataTable
        ' These are tables of the same ds that cmdGenerate_Click writes out, so rows added here
        ' appear in the XML.
        CurrtblMD = ds.Tables("tdsdetails216AA")
        ConttblMD = New System.Data.DataTable
        ConttblMD = ds.Tables("tdsdetail216A")
        With rsft
            If .RecordCount > 0 Then
                While Not rsft.EOF
                    If i = 0 Then
                        drMD = CurrtblMD.NewRow

                        ' The & "" turns a Null field into an empty string, and Val then turns
                        ' blank or non-numeric text into 0.
                        drMD("TOT_TDS_SCHD_8850") = Val(rsft.Fields("Fig_Tot1").Value & "")
                        drMD("TOT_TDS_SCHD_8855") = Val(rsft.Fields("Fig_Tot2").Value & "")

                        ' The 25 here matches the tdsdetails216AA_Id given to each detail row
                        ' below, which links the details to this header.
                        drMD("tdsdetails216AA_Id") = Val("25")
                        drMD("formno2_Id") = Val("67")
                        CurrtblMD.Rows.Add(drMD)
                    End If

                    drMD = ConttblMD.NewRow
                    drMD("employername") = Trim(rsft.Fields("Name_Bank").Value & "")
                    ' The two address lines are trimmed and joined with one space; when both are
                    ' empty the lone space is trimmed away, leaving "".
                    drMD("employeraddress") = Trim(Trim(rsft.Fields("Add_Bank1").Value & "") & " " & Trim(rsft.Fields("Add_Bank2").Value & ""))
                    ' Area code, AO type, range code and AO number are always written as zero.
                    drMD("tds_area_cd") = "0"
                    drMD("Tds_ao_typ") = "0"
                    drMD("Tds_range_cd") = Val("0")

                    drMD("Tds_ao_no") = Val("0")

                    drMD("circlepplrname") = Trim(rsft.Fields("Circle").Value & "")
                    drMD("tan") = Trim(rsft.Fields("tan").Value & "")

                    ' Only the first three characters of TDS_Sec are kept, so any longer section
                    ' text is cut to its leading three characters.
                    drMD("sectioncode") = Trim(Microsoft.VisualBasic.Left(rsft.Fields("TDS_Sec").Value & "", 3) & "")

                    ' A blank Date_Dep leaves tdsdate unset on the row instead of passing an empty
                    ' string to JalriviaDate.
                    If rsft.Fields("Date_Dep").Value & "" = "" Then
                    Else
                        drMD("tdsdate") = JalriviaDate(rsft.Fields("Date_Dep").Value & "")
                    End If

                    drMD("nature_of_payment") = Val(rsft.Fields("Nat_Payment").Value & "")
                    drMD("amountpaid") = Val(rsft.Fields("Amt_Recd").Value & "")
                    drMD("ded_rate") = Val(rsft.Fields("Rate_Intt").Value & "")
                    drMD("incomeded") = Val(rsft.Fields("Bank_Amt").Value & "")
                    drMD("tdscredit") = Val(rsft.Fields("Last_Amt").Value & "")
                    ' Every detail row points at header id 25, never at the second header, 26.
                    drMD("tdsdetails216AA_Id") = Val("25")
                    ConttblMD.Rows.Add(drMD)

                    ' Runs after the first detail row has been added, so the id-26 header comes
                    ' after it in the table.
                    If i = 0 Then
                        drMD = CurrtblMD.NewRow

                        drMD("TOT_TDS_SCHD_8850") = Val(rsft.Fields("Fig_Tot1").Value & "")
                        drMD("TOT_TDS_SCHD_8855") = Val(rsft.Fields("Fig_Tot2").Value & "")

                        drMD("tdsdetails216AA_Id") = Val("26")
                        drMD("formno2_Id") = Val("67")
                        CurrtblMD.Rows.Add(drMD)
                    End If
                    ' From here on, only detail rows are added.
                    i = 1

                    rsft.MoveNext()
                End While
            End If

        End With
        rsft.Close()
    End Sub

#End Region

#Region "Button Click Events"

    ''' <summary>
    ''' ClientPath changes only when the dialog is confirmed; cancelling keeps any earlier path.
    ''' </summary>
    Private Sub cmdBrowse2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowse2.Click
        SFD.Filter = "Xml Files(*.xml)|*.xml"
        SFD.DefaultExt = ".Xml"
        SFD.FileName = "Form2.xml"
        If SFD.ShowDialog() = DialogResult.OK Then
            ClientPath = SFD.FileName
            txtXML.Text = Trim(ClientPath)
        End If
    End Sub

#End Region

#Region "Timer Click"

    ''' <summary>
    ''' Advances Tag through "1", "2", "3", "4" and back to "1", showing icon2, icon3, icon4 and
    ''' icon1 in turn. Any other Tag, including an unset one, restarts the cycle at icon1 with Tag
    ''' "1".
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

#End Region

#Region "Form Push Button Event"

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

#End Region

#Region "Textbox KeyPress Events"

    Private Sub txtXML_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtXML.KeyPress
        ' Marking every key press as handled stops typed characters from reaching the box.
        e.Handled = True
    End Sub

#End Region

#Region "XML Generate Function"

    ''' <summary>
    ''' The database path, drive and code are fetched before LoadData runs. The file is first
    ''' written in full by WriteXml and rebuilt in place by RemoveRows_Xml. EditXmlFile and edfun1
    ''' to edfun6 then assemble a new version in "_Dup", and edfun6 copies it back.
    ''' </summary>
    Private Sub cmdGenerate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGenerate.Click
        ' An empty or blank path stops here, before any file is written.
        If Trim(txtXML.Text) = "" Then
            MsgBox("Please select the XML File Path", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "XML Generator")
            txtXML.Focus()
            Exit Sub
        End If
        Me.Cursor = Cursors.WaitCursor

        GetDatabasePath()
        GetGlDrive()
        GetGlCode()
        LoadData()

        If MainFlag = 1 Then
            ' WriteXml overwrites any existing file at the path with the whole dataset,
            ' declaration line included.
            ds.WriteXml(ClientPath)
            RemoveRows_Xml()
            EditXmlFile()

            edfun1()
            edfun2()
            edfun3()
            edfun4()
            edfun5()
            edfun6()
            edfun7()
            Me.Cursor = Cursors.Default
            MsgBox("XMl File has been created at " & ClientPath, MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "XML Generator")
        Else
            Me.Cursor = Cursors.Default
            ' In both branches the End statement that follows ends the whole application once the
            ' message is dismissed, not just this form.
            MsgBox("Record does not exist", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "XML Generator")
        End If
        End
    End Sub
    ''' <summary>
    ''' Copies the file line by line into "_Dup" and then copies "_Dup" back over it. On the way it
    ''' drops the NewDataSet root tags, turns the XML declaration into a comment and cuts midnight
    ''' times from date values. It also removes fixed numbers of lines after the first opening tag
    ''' and around the first closing tag of eleven sections.
    ''' </summary>
    Private Sub RemoveRows_Xml()
        ' Each flag marks that the first opening tag, or for the End names the first closing tag,
        ' of one section has been met; a flag is never cleared, so only the first occurrence of
        ' each tag starts a skip.
        Dim flgtraverselp, flgpremium, flgBEErer, flgtds, flgtcs, flgtds216AA, flgBF_CF, flgIncomeFromHouse, _
    flgCapgaiAsset23, flgCapAsset4, flgDeducSec80, flgloadetinv, flgloansnadavance, flgFBTAcTax, flgtdsEnd, _
    flgtcsEnd, flgtds216AAEnd, flgBF_CFEnd, flgIncomeFromHouseEnd, flgCapgaiAsset23End, flgCapAsset4End, _
    flgDeducSec80End As Boolean
        ' Matching counters: a counter starts at 1 when its flag is set, and a line is skipped
        ' while the counter is at or below its limit, so a limit of N drops N lines.
        Dim fltrvlp, flpre, fBEEre, fltdspay, flncomeded, fltds216AA, flBf_losstoyer, flincometrav, _
        flcpasset23, flcpasset4, flndncomeded, fsecurit, flFBTadv, flfbtpay, fltdsEnd, flncomededEnd, _
        fltds216AAEnd, flBf_losstoyerEnd, flincometravEnd, flcpasset23End, flcpasset4End, _
        flndncomededEnd As Double
        Dim fsOut As New FileStream(Me.ClientPath, FileMode.Open)
        ' Deleting a leftover _Dup first keeps FileMode.CreateNew from failing on it.
        Dim fic As New FileInfo(Me.ClientPath & "_Dup")
        If fic.Exists Then
            fic.Delete()
        End If
        Dim fsOut1 As New FileStream(Me.ClientPath & "_Dup", FileMode.CreateNew)
        Dim swcopy As New StreamWriter(fsOut1)

        Dim sw As New StreamReader(fsOut)
        Dim strread As String

        While sw.Peek > -1
            strread = sw.ReadLine()

            ' The root tags are compared untrimmed because WriteXml puts them at the start of the
            ' line; child tags are indented, hence the Trim calls below.
            If strread = "<NewDataSet>" Or strread = "</NewDataSet>" Then
            Else
                ' For example, <?xml version="1.0" standalone="yes"?> becomes <!--xml schema
                ' version="1.0.1" standalone="yes"-->, turning the declaration into a comment. The
                ' rewritten line then goes through the remaining checks and is normally written.
                If InStr(strread, "xml version", CompareMethod.Text) Then
                    strread = Replace(strread, "<?", "<!--")
                    strread = Replace(strread, "?>", "-->")
                    strread = Replace(strread, "1.0", "1.0.1")
                    strread = Replace(strread, "xml", "xml schema")
                End If
                ' For a value with a zero time, everything from "T00:" up to the next "<" is
                ' removed. With "T00:" at position 17 and the closing tag at 31, characters 1 to
                ' 16 are joined with the text from 31 on. Such lines are always written and bypass
                ' the skip counters, so they are never dropped and never use up a skip.
                If InStr(strread, "T00:00:00", CompareMethod.Text) Then
                    Dim strTem As Integer
                    Dim sdrTem As Integer
                    strTem = InStr(strread, "T00:", CompareMethod.Text)
                    sdrTem = InStr(strTem, strread, "<", CompareMethod.Text)
                    strread = Mid(strread, 1, strTem - 1) & Mid(strread, sdrTem)
                    swcopy.WriteLine(strread)
                Else
                    ' After the first <FBT_details> the next 6 lines are dropped, as the counter
                    ' goes from 1 to 7 and skips on values 1 to 6. The other limits work the same
                    ' way, for example 21 lines after <bf_cf_losses_yr> and 1 after
                    ' <tdsdetails216>. Only the first active window in this chain consumes a given
                    ' line.
                    If flgtraverselp = True And fltrvlp <= 6 Then

                        fltrvlp = fltrvlp + 1
                    ElseIf flgpremium = True And flpre <= 5 Then

                        flpre = flpre + 1
                    ElseIf flgBEErer = True And fBEEre <= 1 Then

                        fBEEre = fBEEre + 1

                    ElseIf flgtds = True And fltdspay <= 1 Then

                        fltdspay = fltdspay + 1

                    ElseIf flgtcs = True And flncomeded <= 2 Then

                        flncomeded = flncomeded + 1

                    ElseIf flgtds216AA = True And fltds216AA <= 2 Then

                        fltds216AA = fltds216AA + 1

                    ElseIf flgBF_CF = True And flBf_losstoyer <= 21 Then

                        flBf_losstoyer = flBf_losstoyer + 1

                    ElseIf flgIncomeFromHouse = True And flincometrav <= 10 Then

                        flincometrav = flincometrav + 1

                    ElseIf flgCapgaiAsset23 = True And flcpasset23 <= 2 Then

                        flcpasset23 = flcpasset23 + 1

                    ElseIf flgCapAsset4 = True And flcpasset4 <= 1 Then

                        flcpasset4 = flcpasset4 + 1

                    ElseIf flgDeducSec80 = True And flndncomeded <= 10 Then

                        flndncomeded = flndncomeded + 1

                    Else
                        ' Reached only when no opening window is skipping. The first closing tag
                        ' of each section sets its counter to 1. The chain below then drops that
                        ' closing line itself, moving the counter from 1 to 2, and the next line,
                        ' moving it from 2 to 3.
                        If flgloadetinv = False And Trim(strread) = "</FBT_details>" Then

                            flgloadetinv = True
                            fsecurit = 1
                        End If
                        If flgloansnadavance = False And Trim(strread) = "</advance_FBT_details>" Then

                            flgloansnadavance = True
                            flFBTadv = 1
                        End If
                        If flgFBTAcTax = False And Trim(strread) = "</FBT_SATax_details>" Then

                            flgFBTAcTax = True
                            flfbtpay = 1
                        End If
                        If flgtdsEnd = False And Trim(strread) = "</tdsdetails216>" Then

                            flgtdsEnd = True
                            fltdsEnd = 1
                        End If
                        If flgtcsEnd = False And Trim(strread) = "</tcsdetails2>" Then

                            flgtcsEnd = True
                            flncomededEnd = 1
                        End If
                        If flgtds216AAEnd = False And Trim(strread) = "</tdsdetails216AA>" Then

                            flgtds216AAEnd = True
                            fltds216AAEnd = 1
                        End If
                        If flgBF_CFEnd = False And Trim(strread) = "</bf_cf_losses_yr>" Then

                            flgBF_CFEnd = True
                            flBf_losstoyerEnd = 1
                        End If
                        If flgIncomeFromHouseEnd = False And Trim(strread) = "</incomefromhousedetails>" Then

                            flgIncomeFromHouseEnd = True
                            flincometravEnd = 1
                        End If
                        If flgCapgaiAsset23End = False And Trim(strread) = "</capitalgain23>" Then

                            flgCapgaiAsset23End = True
                            flcpasset23End = 1
                        End If
                        If flgCapAsset4End = False And Trim(strread) = "</special_rates>" Then

                            flgCapAsset4End = True
                            flcpasset4End = 1
                        End If
                        If flgDeducSec80End = False And Trim(strread) = "</depreciation_Sch3>" Then

                            flgDeducSec80End = True
                            flndncomededEnd = 1
                        End If

                        If flgloadetinv = True And fsecurit <= 2 Then

                            fsecurit = fsecurit + 1

                        ElseIf flgloansnadavance = True And flFBTadv <= 2 Then

                            flFBTadv = flFBTadv + 1

                        ElseIf flgFBTAcTax = True And flfbtpay <= 2 Then

                            flfbtpay = flfbtpay + 1

                        ElseIf flgtdsEnd = True And fltdsEnd <= 2 Then

                            fltdsEnd = fltdsEnd + 1

                        ElseIf flgtcsEnd = True And flncomededEnd <= 2 Then

                            flncomededEnd = flncomededEnd + 1

                        ElseIf flgtds216AAEnd = True And fltds216AAEnd <= 2 Then

                            fltds216AAEnd = fltds216AAEnd + 1

                        ElseIf flgBF_CFEnd = True And flBf_losstoyerEnd <= 2 Then

                            flBf_losstoyerEnd = flBf_losstoyerEnd + 1

                        ElseIf flgIncomeFromHouseEnd = True And flincometravEnd <= 2 Then

                            flincometravEnd = flincometravEnd + 1

                        ElseIf flgCapgaiAsset23End = True And flcpasset23End <= 2 Then

                            flcpasset23End = flcpasset23End + 1

                        ElseIf flgCapAsset4End = True And flcpasset4End <= 2 Then

                            flcpasset4End = flcpasset4End + 1

                        ElseIf flgDeducSec80End = True And flndncomededEnd <= 2 Then

                            flndncomededEnd = flndncomededEnd + 1

                        Else
                            ' Lines that pass every check are copied. An opening tag is written
                            ' before its flag is set, so the tag itself stays and only the lines
                            ' after it are dropped.
                            swcopy.WriteLine(strread)
                            If flgtraverselp = False And Trim(strread) = "<FBT_details>" Then

                                flgtraverselp = True
                                fltrvlp = 1

                            End If
                            If flgpremium = False And Trim(strread) = "<advance_FBT_details>" Then

                                flgpremium = True
                                flpre = 1

                            End If
                            If flgBEErer = False And Trim(strread) = "<FBT_SATax_details>" Then

                                flgBEErer = True
                                fBEEre = 1

                            End If

                            If flgtds = False And Trim(strread) = "<tdsdetails216>" Then

                                flgtds = True
                                fltdspay = 1

                            End If
                            If flgtcs = False And Trim(strread) = "<tcsdetails2>" Then

                                flgtcs = True
                                flncomeded = 1

                            End If
                            If flgtds216AA = False And Trim(strread) = "<tdsdetails216AA>" Then

                                flgtds216AA = True
                                fltds216AA = 1

                            End If
                            If flgBF_CF = False And Trim(strread) = "<bf_cf_losses_yr>" Then

                                flgBF_CF = True
                                flBf_losstoyer = 1

                            End If
                            If flgIncomeFromHouse = False And Trim(strread) = "<incomefromhousedetails>" Then

                                flgIncomeFromHouse = True
                                flincometrav = 1
                            End If
                            If flgCapgaiAsset23 = False And Trim(strread) = "<capitalgain23>" Then

                                flgCapgaiAsset23 = True
                                flcpasset23 = 1
                            End If
                            If flgCapAsset4 = False And Trim(strread) = "<special_rates>" Then

                                flgCapAsset4 = True
                                flcpasset4 = 1
                            End If
                            If flgDeducSec80 = False And Trim(strread) = "<depreciation_Sch3>" Then

                                flgDeducSec80 = True
                                flndncomeded = 1

                            End If

                        End If
                    End If
                End If
            End If
        End While
        ' Both streams are closed before the copy so neither file is still open; CopyTo then
        ' overwrites the original, and the temporary file is removed.
        sw.Close()
        swcopy.Close()

        fic.CopyTo(Me.ClientPath, True)
        fic.Delete()

    End Sub
    ''' <summary>
    ''' Starts a fresh "_Dup" holding every line of the file up to and including the first one
    ''' containing &lt;outgoingduringyear1&gt;; if that tag is absent, the whole file is copied.
    ''' ClientPath itself is not changed here, and the edfun passes append to this "_Dup".
    ''' </summary>
    Private Sub EditXmlFile()
        Me.fs = New FileStream(Me.ClientPath, FileMode.Open)
        Dim tib As New FileInfo(Me.ClientPath & "_Dup")
        If tib.Exists Then
            tib.Delete()
        End If
        Dim fstd As New FileStream(Me.ClientPath & "_Dup", FileMode.CreateNew)
        Dim streame As New StreamWriter(fstd)
        Dim read1 As New StreamReader(fs)
        Dim stremread As String

        While read1.Peek > -1
            stremread = read1.ReadLine
            ' InStr with CompareMethod.Text matches anywhere in the line without regard to case,
            ' and its nonzero position counts as True.
            If InStr(stremread, "<outgoingduringyear1>", CompareMethod.Text) Then
                streame.WriteLine(stremread)
                Exit While
            Else
                streame.WriteLine(stremread)
            End If
        End While
        read1.Close()
        streame.Close()
    End Sub
    ''' <summary>
    ''' Appends to "_Dup" the lines from the first one containing &lt;balance_sheet&gt; through the
    ''' first later one containing &lt;/profit_loss_account&gt;. If the start marker is never found,
    ''' nothing is appended. It reads the file from its beginning, so it does not depend on where
    ''' EditXmlFile stopped.
    ''' </summary>
    Private Sub edfun1()

        Dim flg As Integer
        Me.fs = New FileStream(Me.ClientPath, FileMode.Open)
        ' Append keeps what EditXmlFile and earlier passes wrote and adds to the end of it.
        Dim fstd As New FileStream(Me.ClientPath & "_Dup", FileMode.Append)
        Dim streame As New StreamWriter(fstd)
        Dim read1 As New StreamReader(fs)
        Dim stremread As String
        While read1.Peek > -1
            stremread = read1.ReadLine()
            ' Once flg is 1, every line is copied; before that, only the start-marker line gets
            ' through, so an end marker seen before the start is ignored. If the start line also
            ' holds the end marker, the run is that one line.
            If flg = 1 Then
            ElseIf InStr(stremread, "<balance_sheet>", CompareMethod.Text) Then
            Else
                Continue While
            End If
            streame.WriteLine(stremread)
            If InStr(stremread, "</profit_loss_account>", CompareMethod.Text) Then
                Exit While
            End If
            flg = 1
        End While
        read1.Close()
        streame.Close()
    End Sub
    ''' <summary>
    ''' Copies from the first &lt;other_info&gt; line through the first line containing the opening
    ''' &lt;othinfo_incomeexpend_amt&gt; tag. This leaves the element open for edfun4 to close after
    ''' it adds more children.
    ''' </summary>
    Private Sub edfun2()

        Dim flg As Integer

        Me.fs = New FileStream(Me.ClientPath, FileMode.Open)
        Dim fstd As New FileStream(Me.ClientPath & "_Dup", FileMode.Append)
        Dim streame As New StreamWriter(fstd)
        Dim read1 As New StreamReader(fs)
        Dim stremread As String

        While read1.Peek > -1
            stremread = read1.ReadLine()
            If flg = 1 Then
            ElseIf InStr(stremread, "<other_info>", CompareMethod.Text) Then
            Else
                Continue While
            End If
            streame.WriteLine(stremread)
            If InStr(stremread, "<othinfo_incomeexpend_amt>", CompareMethod.Text) Then
                Exit While
            End If
            flg = 1
        End While
        read1.Close()
        streame.Close()
    End Sub
    ''' <summary>
    ''' Copies only the first &lt;principalitemdet&gt; element, from its opening line to its first
    ''' closing line.
    ''' </summary>
    Private Sub edfun3()
        Dim flg As Integer
        Me.fs = New FileStream(Me.ClientPath, FileMode.Open)
        Dim fstd As New FileStream(Me.ClientPath & "_Dup", FileMode.Append)
        Dim streame As New StreamWriter(fstd)
        Dim read1 As New StreamReader(fs)
        Dim stremread As String
        While read1.Peek > -1
            stremread = read1.ReadLine()
            If flg = 1 Then
            ElseIf InStr(stremread, "<principalitemdet>", CompareMethod.Text) Then
            Else
                Continue While
            End If

            streame.WriteLine(stremread)
            If InStr(stremread, "</principalitemdet>", CompareMethod.Text) Then
                Exit While
            End If
            flg = 1
        End While

        read1.Close()
        streame.Close()
    End Sub
    ''' <summary>
    ''' Copies from &lt;othinfo_gross_turnover_perct&gt; through the line with
    ''' &lt;othinfo_material_consumption_perct&gt;, continuing the &lt;other_info&gt; block that
    ''' edfun2 began.
    ''' </summary>
    Private Sub edfun4()
        Dim flg As Integer
        Me.fs = New FileStream(Me.ClientPath, FileMode.Open)
        Dim fstd As New FileStream(Me.ClientPath & "_Dup", FileMode.Append)
        Dim streame As New StreamWriter(fstd)

        Dim read1 As New StreamReader(fs)
        Dim stremread As String
        While read1.Peek > -1
            stremread = read1.ReadLine()

            If flg = 1 Then
            ElseIf InStr(stremread, "<othinfo_gross_turnover_perct>", CompareMethod.Text) Then
            Else
                Continue While
            End If
            streame.WriteLine(stremread)
            If InStr(stremread, "<othinfo_material_consumption_perct>", CompareMethod.Text) Then
                Exit While
            End If
            flg = 1
        End While
        ' Closes the <other_info> opened in edfun2, only when there was one to close.
        If flg = 1 Then streame.WriteLine("</other_info>")
        read1.Close()
        streame.Close()

    End Sub
    ''' <summary>
    ''' Appends the lines from the first &lt;salaryincome&gt; through the first
    ''' &lt;/FBT_Payable_Refundable&gt;.
    ''' </summary>
    Private Sub edfun5()
        Dim flg As Integer

        Me.fs = New FileStream(Me.ClientPath, FileMode.Open)
        Dim fstd As New FileStream(Me.ClientPath & "_Dup", FileMode.Append)
        Dim streame As New StreamWriter(fstd)

        Dim read1 As New StreamReader(fs)
        Dim stremread As String
        While read1.Peek > -1
            stremread = read1.ReadLine()

            If flg = 1 Then
            ElseIf InStr(stremread, "<salaryincome>", CompareMethod.Text) Then
            Else
                Continue While
            End If
            streame.WriteLine(stremread)
            If InStr(stremread, "</FBT_Payable_Refundable>", CompareMethod.Text) Then
                Exit While
            End If
            flg = 1
        End While
        read1.Close()
        streame.Close()

    End Sub
    ''' <summary>
    ''' Appends the lines from the first &lt;Salaries&gt; through the first &lt;/formpatterns&gt;.
    ''' It then replaces the file at ClientPath with the assembled "_Dup" and deletes "_Dup", so any
    ''' later step reads the rebuilt file.
    ''' </summary>
    Private Sub edfun6()
        Dim flg As Integer
        Me.fs = New FileStream(Me.ClientPath, FileMode.Open)
        Dim fic As FileInfo
        Dim fsOut As New FileStream(Me.ClientPath & "_Dup", FileMode.Append)
        Dim swcopy As New StreamWriter(fsOut)
        Dim sw As New StreamReader(fs)
        Dim strread As String
        While sw.Peek > -1
            strread = sw.ReadLine()

            If flg = 1 Then
            ElseIf InStr(strread, "<Salaries>", CompareMethod.Text) Then
            Else
                Continue While
            End If
            swcopy.WriteLine(strread)
            If InStr(strread, "</formpatterns>", CompareMethod.Text) Then
                Exit While
            End If
            flg = 1
        End While

        ' The reader and writer are closed first so that neither file is held open during the copy
        ' and delete.
        sw.Close()
        swcopy.Close()
        fic = New FileInfo(Me.ClientPath & "_Dup")
        Dim teq As FileInfo = fic.CopyTo(Me.ClientPath, True)
        fic.Delete()
    End Sub

#End Region

End Class
