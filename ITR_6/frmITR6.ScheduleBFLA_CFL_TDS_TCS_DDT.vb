' Rewrites sections of the XML return file at ClientPath line by line, appending the result to a
' companion file named ClientPath plus "_Dup". Along the way it moves, renames, inserts or drops
' elements so that child elements come out in a different order. Each routine opens ClientPath
' through the shared fs field and scans for a line containing StartStr. It then treats the
' following lines as a fixed sequence of one element per line, and stops at EndStr or at a
' schedule's closing tag. Lines outside the matched sections are not copied, and because "_Dup" is
' opened in Append mode, output from successive calls accumulates in it. Only edfunGeneral_CFL,
' when flg is True, copies "_Dup" over ClientPath and deletes it; several branches depend on the
' year read from the first four characters of GlYear.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports System.Xml.XPath
Imports System.Math
Imports ITR_6.mdMain
Imports ADODB
Partial Public Class frmITR6
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Copies the section from the first line containing StartStr through the line containing
	''' EndStr. Inside each &lt;CarryFwdLossDetail&gt; block it moves the second child line after
	''' the next two and inserts one of the stored Loss1 to Loss4 lines ahead of it; with flg True
	''' the rebuilt file replaces ClientPath.
	''' </summary>
	Private Sub edfunGeneral_CFL(ByVal StartStr As String, ByVal EndStr As String, Optional ByVal flg As Boolean = False)
		' FileMode.Open requires ClientPath to exist already; closing sr at the end also releases
		' this stream.
		fs = New FileStream(ClientPath, FileMode.Open)
		' Append creates "_Dup" if it is missing and otherwise adds to its end, so leftover
		' content from an earlier call stays ahead of this output.
		Dim fs_Dup As FileStream = New FileStream(ClientPath & "_Dup", FileMode.Append)
		Dim sw As StreamWriter = New StreamWriter(fs_Dup)
		Dim sr As StreamReader = New StreamReader(fs)
		Dim FromPY As String = ""
		Dim Loss4PrevPY As String = ""
		Dim Loss3PrevPY As String = ""
		Dim Loss2PrevPY As String = ""
		' These flags are set by a year group's opening tag and consumed by the next
		' <CarryFwdLossDetail>: Loss0PrevPY suppresses lines, and the other four choose which
		' stored Loss line to insert.
		Dim Loss0PrevPY As Boolean = False
		Dim Loss4PrevY As Boolean = False
		Dim Loss3PrevY As Boolean = False
		Dim Loss2PrevY As Boolean = False
		Dim Loss1PrevY As Boolean = False
		Dim Str As String
		' Cntr becomes 1 once StartStr has been seen, so every later line is processed even
		' without StartStr; lines before that are skipped without being written.
		Dim Cntr As Integer
		Do While sr.Peek > -1
			Str = sr.ReadLine
			If Cntr = 1 OrElse InStr(Str, StartStr, CompareMethod.Text) <> 0 Then
				' Trim makes the tag match independent of indentation; the opening tag itself
				' still reaches the write at the bottom of the loop.
				Select Case Trim(Str)
					Case "<LossCFFromPrev8thYearFromAY>"
						Loss0PrevPY = True
					Case "<LossCFFromPrev3rdYearFromAY>"
						Loss4PrevY = True
					Case "<LossCFFromPrev2ndYearFromAY>"
						Loss3PrevY = True
					Case "<LossCFFromPrevYrToAY>"
						Loss2PrevY = True
					Case "<LossCFCurrentAssmntYear>"
						Loss1PrevY = True
				End Select
				' Example: if the block lines after <CarryFwdLossDetail> are A, B, C, D, E, F, G,
				' the output is <CarryFwdLossDetail>, A, C, D, the chosen Loss line, B, E, F, G.
				' With Loss0PrevPY set, C, D, E and F are dropped, giving A, the Loss line if any,
				' B, G.
				If Trim(Str) = "<CarryFwdLossDetail>" Then
					sw.WriteLine(Str)
					Str = sr.ReadLine
					sw.WriteLine(Str)
					Str = sr.ReadLine
					FromPY = Str
					Str = sr.ReadLine
					If Loss0PrevPY = False Then sw.WriteLine(Str)
					Str = sr.ReadLine
					If Loss0PrevPY = False Then sw.WriteLine(Str)
					' At most one stored line is inserted per block, checked from Loss1 down to
					' Loss4. A flag is cleared only when its line is written, so a flag whose
					' stored value is empty stays set for later blocks.
					If Loss1PrevY = True And Loss1 <> "" Then
						sw.WriteLine(Loss1)
						Loss1PrevY = False
					ElseIf Loss2PrevY = True And Loss2 <> "" Then
						sw.WriteLine(Loss2)
						Loss2PrevY = False
					ElseIf Loss3PrevY = True And Loss3 <> "" Then
						sw.WriteLine(Loss3)
						Loss3PrevY = False
					ElseIf Loss4PrevY = True And Loss4 <> "" Then
						sw.WriteLine(Loss4)
						Loss4PrevY = False
					End If
					sw.WriteLine(FromPY)
					Str = sr.ReadLine
					If Loss0PrevPY = False Then sw.WriteLine(Str)
					Str = sr.ReadLine
					If Loss0PrevPY = False Then sw.WriteLine(Str)
					' The line after the block's fixed children is left in Str, so the common
					' write below handles it and the EndStr test sees it. Loss0PrevPY is reset so
					' its suppression covers only one block.
					Str = sr.ReadLine
					Loss0PrevPY = False
				End If
				If Trim(Str) <> "" Then sw.WriteLine(Str)
				' The EndStr line is written before leaving, so the section's closing line is
				' kept.
				If InStr(Str, EndStr, CompareMethod.Text) <> 0 Then
					Exit Do
				Else
					Cntr = 1
				End If
			End If
		Loop
		sr.Close()
		sw.Close()
		
		' CopyTo with overwrite replaces ClientPath with the rebuilt content, and the delete
		' empties the way for the next Append. Without flg, "_Dup" stays for later calls to add
		' to.
		If flg = True Then
			Dim fileSample As FileInfo = New FileInfo(ClientPath & "_Dup")
			Dim fileCopy As FileInfo = fileSample.CopyTo(ClientPath, True)
			fileSample.Delete()
		End If
		
	End Sub
	''' <summary>
	''' For each line containing StartStr, holds the next line back and writes it after the
	''' &lt;/TotalBFLossSetOff&gt; line. Between them it renames IncCYLA tags to IncBFLA, removes
	''' current-year set-off elements and, from year 2019, inserts zero-filled blocks.
	''' </summary>
	Private Sub edfunGeneral_BFLA(ByVal StartStr As String, ByVal EndStr As String)
		fs = New FileStream(ClientPath, FileMode.Open)
		Dim fs_Dup As FileStream = New FileStream(ClientPath & "_Dup", FileMode.Append)
		Dim sw As StreamWriter = New StreamWriter(fs_Dup)
		Dim sr As StreamReader = New StreamReader(fs)
		Dim FromPY As String
		Dim Str As String
		Do While sr.Peek > -1
			Str = sr.ReadLine
			' Lines before StartStr, and between matched sections, are not written.
			If InStr(Str, StartStr, CompareMethod.Text) <> 0 Then
				sw.WriteLine(Str)
				Str = sr.ReadLine
				FromPY = Str
				' On entry Str still holds the held line, so the condition is first tested on it;
				' the line containing </TotalBFLossSetOff> is written before the loop ends.
				Do While InStr(Str, "</TotalBFLossSetOff>", CompareMethod.Text) = 0
					Str = sr.ReadLine
					' When the leading four characters of GlYear read as 2019 or later, a new
					' zero-filled element is written just before each of these four opening tags.
					' Example: on <LTCG10Per> the output gains
					' <STCGDTAARate><IncBFLA>…zeros…</IncBFLA></STCGDTAARate>, followed by the
					' <LTCG10Per> line itself.
					If Val(Mid(GlYear, 1, 4)) >= 2019 And (Trim(Str) = "<SpeculationIncome>" Or Trim(Str) = "<LTCG10Per>" Or Trim(Str) = "<OthSrcExclRaceHorse>" Or Trim(Str) = "<TotalBFLossSetOff>") Then
						If Trim(Str) = "<SpeculationIncome>" Then
							sw.WriteLine("<ProfGainUs115B>")
						End If
						If Trim(Str) = "<LTCG10Per>" Then
							sw.WriteLine("<STCGDTAARate>")
						End If
						If Trim(Str) = "<OthSrcExclRaceHorse>" Then
							sw.WriteLine("<LTCGDTAARate>")
						End If
						If Trim(Str) = "<TotalBFLossSetOff>" Then
							sw.WriteLine("<IncOSDTAA>")
						End If
						sw.WriteLine("<IncBFLA>")
						sw.WriteLine("<IncOfCurYrUndHeadFromCYLA>0</IncOfCurYrUndHeadFromCYLA>")
						' The block placed before <TotalBFLossSetOff> omits the same-head set-off
						' element; the other three include it.
						If Trim(Str) <> "<TotalBFLossSetOff>" Then
							sw.WriteLine("<BFlossPrevYrUndSameHeadSetoff>0</BFlossPrevYrUndSameHeadSetoff>")
						End If
						sw.WriteLine("<BFUnabsorbedDeprSetoff>0</BFUnabsorbedDeprSetoff>")
						sw.WriteLine("<BFAllUs35Cl4Setoff>0</BFAllUs35Cl4Setoff>")
						sw.WriteLine("<IncOfCurYrAfterSetOffBFLosses>0</IncOfCurYrAfterSetOffBFLosses>")
						sw.WriteLine("</IncBFLA>")
						If Trim(Str) = "<SpeculationIncome>" Then
							sw.WriteLine("</ProfGainUs115B>")
						End If
						If Trim(Str) = "<LTCG10Per>" Then
							sw.WriteLine("</STCGDTAARate>")
						End If
						If Trim(Str) = "<OthSrcExclRaceHorse>" Then
							sw.WriteLine("</LTCGDTAARate>")
						End If
						If Trim(Str) = "<TotalBFLossSetOff>" Then
							sw.WriteLine("</IncOSDTAA>")
						End If
					End If
					
					' Lines containing any of these five tags are dropped. Every other line is
					' written with IncCYLA renamed to IncBFLA, which changes opening and closing
					' tags alike.
					If InStr(Str, "<IncOfCurYrUnderThatHead>", CompareMethod.Text) <> 0 Then
					ElseIf InStr(Str, "<HPlossCurYrSetoff>", CompareMethod.Text) <> 0 Then
					ElseIf InStr(Str, "<BusLossSetoff>", CompareMethod.Text) <> 0 Then
					ElseIf InStr(Str, "<OthSrcLossNoRaceHorseSetoff>", CompareMethod.Text) <> 0 Then
					ElseIf InStr(Str, "<IncOfCurYrAfterSetOff>", CompareMethod.Text) <> 0 Then
					Else
						sw.WriteLine(Replace(Str, "IncCYLA", "IncBFLA"))
					End If
				Loop
				sw.WriteLine(FromPY)
				' Only a line containing EndStr is written here; any other line read at this point
				' is discarded, and the scan for StartStr continues.
				Str = sr.ReadLine
				If InStr(Str, EndStr, CompareMethod.Text) <> 0 Then
					sw.WriteLine(Str)
					Exit Do
				End If
			End If
		Loop
		sr.Close()
		sw.Close()
	End Sub
    ''' <summary>
    ''' Reorders each detail entry of Schedule TDS2 (TempSEC 1) or TDS3 (TempSEC 2). Up to seven
    ''' lines after the entry's opening line are held and the employer or deductor block is copied
    ''' first. The held lines are then written after it, with zero or default values normalised or
    ''' removed according to the year.
    ''' </summary>
    Private Sub edfunGeneral_TDS2_2014(ByVal StartStr As String, ByVal EndStr As String, ByVal TempSEC As Double)
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fs_Dup As FileStream = New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As StreamWriter = New StreamWriter(fs_Dup)
        Dim sr As StreamReader = New StreamReader(fs)
        Dim Str As String
        Dim ToPAN As String = ""
        Dim ToName As String = ""
        Dim TToPAN As String = ""
        Dim TToName As String = ""
        Dim ToDuctedYr As String = ""
        Dim ToTDSDetl As String = ""
        Dim GaringStr As String = ""
        Dim RecFnd As Boolean = False

        ' The default names apply before 2018 and for TempSEC values other than 1 and 2; from
        ' 2018, TempSEC 2 switches to the Tds3 variant.
        Dim EmployLineStart As String = "<EmployerOrDeductorOrCollectDetl>"
        Dim EmployLineEnd As String = "</EmployerOrDeductorOrCollectDetl"
        If Val(Mid(GlYear, 1, 4)) >= 2018 Then
            If TempSEC = 1 Then
                EmployLineStart = "<EmployerOrDeductorOrCollectDetl>"
                EmployLineEnd = "</EmployerOrDeductorOrCollectDetl"
            ElseIf TempSEC = 2 Then
                EmployLineStart = "<EmployerOrDeductorOrCollectDetlTds3>"
                EmployLineEnd = "</EmployerOrDeductorOrCollectDetlTds3"
            End If
        End If
        Do While sr.Peek > -1
            Str = sr.ReadLine
            ' The scan stops at the schedule's closing tag, which is not written.
            If TempSEC = 1 And Trim(Str) = Trim("</ScheduleTDS2>") Then
                Exit Do
            ElseIf TempSEC = 2 And Trim(Str) = Trim("</ScheduleTDS3>") Then
                Exit Do
            ElseIf InStr(Str, StartStr, CompareMethod.Text) And InStr(Str, Trim(EndStr), CompareMethod.Text) = 0 Then
                sw.WriteLine(Str)
                Str = sr.ReadLine
                ToPAN = Str
                ' From 2018 a credit-name line of S is written in place instead of being held.
                If Val(Mid(GlYear, 1, 4)) >= 2018 And Trim(Str) = "<TDSCreditName>S</TDSCreditName>" Then
                    sw.WriteLine(Str)
                    ToPAN = ""
                End If

                Str = sr.ReadLine
                ToName = Str
                Str = sr.ReadLine
                TToPAN = Str
                Str = sr.ReadLine
                TToName = Str
                Str = sr.ReadLine
                ToDuctedYr = Str
                Str = sr.ReadLine
                ToTDSDetl = Str
                Str = sr.ReadLine
                GaringStr = Str
                ' From 2018, when the held sixth line is exactly the expected opening detail tag,
                ' it and the next line are written now so the copy loop continues that block.
                ' Otherwise, a held seventh line that merely starts with the detail tag prefix is
                ' written instead.
                If Val(Mid(GlYear, 1, 4)) >= 2018 And Trim(ToTDSDetl) = EmployLineStart Then
                    sw.WriteLine(ToTDSDetl)
                    sw.WriteLine(GaringStr)
                    ToTDSDetl = ""
                    GaringStr = ""
                Else
                    If Mid(Trim(GaringStr), 1, Len("<EmployerOrDeductorOrCollectDetl")) = "<EmployerOrDeductorOrCollectDetl" Then
                        sw.WriteLine(GaringStr)
                        GaringStr = ""
                    End If
                End If
                ' Copies lines up to and including the first closing detail tag, and the prefix
                ' match also covers the Tds3 closing tag. Because Str holds the seventh held line
                ' on entry, nothing is copied if that line already closes the block.
                Do While InStr(Str, "</EmployerOrDeductorOrCollectDetl", CompareMethod.Text) = 0
                    Str = sr.ReadLine
                    sw.WriteLine(Str)
                Loop

                ' A deducted-year value of 0 is widened to 0000. For the third held line from 2018
                ' it is cleared instead, as is a zero brought-forward amount.
                If Trim(ToPAN) = "<DeductedYr>0</DeductedYr>" Then
                    ToPAN = "<DeductedYr>0000</DeductedYr>"
                End If
                If Trim(ToName) = "<DeductedYr>0</DeductedYr>" Then
                    ToName = "<DeductedYr>0000</DeductedYr>"
                End If
                If Trim(TToPAN) = "<DeductedYr>0</DeductedYr>" Then
                    If Val(Mid(GlYear, 1, 4)) < 2018 Then
                        TToPAN = "<DeductedYr>0000</DeductedYr>"
                    Else
                        TToPAN = ""
                    End If
                End If
                If Val(Mid(GlYear, 1, 4)) >= 2018 And Trim(TToName) = "<BroughtFwdTDSAmt>0</BroughtFwdTDSAmt>" Then
                    TToName = ""
                End If
                ' Trimming the literal reduces the test to the bare empty certificate-number tag.
                ' Cleared held values, such as ToPAN emptied above, are still written as empty
                ' lines.
                If Trim(ToPAN) <> Trim("        <UniqueTDSCerNo />") Then
                    sw.WriteLine(ToPAN)
                End If
                If Trim(ToName) <> Trim("        <UniqueTDSCerNo />") Then
                    sw.WriteLine(ToName)
                End If
                sw.WriteLine(TToPAN)
                sw.WriteLine(TToName)
                ' From 2018 the next line is read: if it opens <TaxDeductCreditDtls>, that block
                ' is copied without zero own-hands lines; if not, the line is not written.
                If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                    Str = sr.ReadLine
                    If Trim(Str) = "<TaxDeductCreditDtls>" Then
                        sw.WriteLine(Str)
                        Do While InStr(Str, "</TaxDeductCreditDtls", CompareMethod.Text) = 0
                            Str = sr.ReadLine
                            If Trim(Str) <> "<TaxDeductedOwnHands>0</TaxDeductedOwnHands>" Then
                                sw.WriteLine(Str)
                            End If
                        Loop
                    End If
                End If
                sw.WriteLine(ToDuctedYr)
                ' An empty value here means the line was already written before the copy loop.
                If ToTDSDetl <> "" Then sw.WriteLine(ToTDSDetl)
                If GaringStr <> "" Then sw.WriteLine(GaringStr)
                ' Only a line containing EndStr is written; any other line read here is dropped.
                Str = sr.ReadLine
                If InStr(Str, EndStr, CompareMethod.Text) Then
                    sw.WriteLine(Str)
                End If
            End If
        Loop
        sr.Close()
        sw.Close()
    End Sub
    ''' <summary>
    ''' Reorders each Schedule TCS entry: five lines after the entry's opening line are held, the
    ''' collector detail block is copied first, and the held lines follow it.
    ''' </summary>
    Private Sub edfunGeneral_TCS2014(ByVal StartStr As String, ByVal EndStr As String)
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fs_Dup As FileStream = New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As StreamWriter = New StreamWriter(fs_Dup)
        Dim sr As StreamReader = New StreamReader(fs)
        Dim Str As String
        Dim ToPAN As String
        Dim ToName As String
        Dim TToPAN As String
        Dim TToName As String
        Dim ToDuctedYr As String
        Dim ToTDSDetl As String

        Do While sr.Peek > -1
            Str = sr.ReadLine
            ' The exact match, including four spaces of indentation, ends the scan; a differently
            ' indented closing tag does not match.
            If Str = "    </ScheduleTCS>" Then
                Exit Do
            ElseIf InStr(Str, StartStr, CompareMethod.Text) And InStr(Str, Trim(EndStr), CompareMethod.Text) = 0 Then
                sw.WriteLine(Str)
                Str = sr.ReadLine
                ToPAN = Str
                Str = sr.ReadLine
                ToName = Str
                Str = sr.ReadLine
                TToPAN = Str
                Str = sr.ReadLine
                TToName = Str
                Str = sr.ReadLine
                ToDuctedYr = Str
                ' Str holds the fifth held line on entry; lines are copied up to and including the
                ' closing detail tag.
                Do While InStr(Str, "</EmployerOrDeductorOrCollectDetl>", CompareMethod.Text) = 0
                    Str = sr.ReadLine
                    sw.WriteLine(Str)
                Loop
                If Val(Mid(GlYear, 1, 4)) < 2018 Then
                    sw.WriteLine(ToPAN)
                    sw.WriteLine(ToName)
                Else
                    ' From 2018 a year line equal to the prior year is dropped. For a GlYear
                    ' starting with 2018 the compared text is <DeductedYr>2017</DeductedYr>,
                    ' because the subtraction binds tighter than &. A zero brought-forward TCS
                    ' amount is dropped as well.
                    If Trim(ToPAN) <> "<DeductedYr>" & Val(Mid(GlYear, 1, 4)) - 1 & "</DeductedYr>" Then
                        sw.WriteLine(ToPAN)
                    End If
                    If Trim(ToName) <> "<BroughtFwdTCSAmt>0</BroughtFwdTCSAmt>" Then
                        sw.WriteLine(ToName)
                    End If
                End If
                sw.WriteLine(TToPAN)
                sw.WriteLine(TToName)
                sw.WriteLine(ToDuctedYr)
                Str = sr.ReadLine
                If InStr(Str, EndStr, CompareMethod.Text) Then
                    sw.WriteLine(Str)
                End If
            End If
        Loop
        sr.Close()
        sw.Close()
    End Sub
    ''' <summary>
    ''' Moves the first two lines after each entry's opening line (four before 2011) to after the
    ''' detail block, removing empty certificate-number lines from that block. TTT 1 stops at
    ''' Schedule TDS2's closing tag and TTT 2 at Schedule TCS's.
    ''' </summary>
    Private Sub edfunGeneral_TDS2(ByVal StartStr As String, ByVal EndStr As String, ByVal TTT As Double)
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fs_Dup As FileStream = New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As StreamWriter = New StreamWriter(fs_Dup)
        Dim sr As StreamReader = New StreamReader(fs)
        Dim Str As String
        Dim ToPAN As String
        Dim ToName As String
        Dim TToPAN As String
        Dim TToName As String

        Do While sr.Peek > -1
            Str = sr.ReadLine
            ' The TDS2 test compares the untrimmed line, with four spaces of indentation, while
            ' the TCS test trims it.
            If Str = "    </ScheduleTDS2>" And TTT = 1 Then
                Exit Do
            ElseIf Trim(Str) = "</ScheduleTCS>" And TTT = 2 Then
                Exit Do
            ElseIf InStr(Str, StartStr, CompareMethod.Text) And InStr(Str, Trim(EndStr), CompareMethod.Text) = 0 Then
                sw.WriteLine(Str)
                Str = sr.ReadLine
                ToPAN = Str
                Str = sr.ReadLine
                ToName = Str
                If Val(Mid(GlYear, 1, 4)) < 2011 Then
                    Str = sr.ReadLine
                    TToPAN = Str
                    Str = sr.ReadLine
                    TToName = Str
                End If
                ' The loop's first test is made on the last held line, so a held line that already
                ' closes the block copies nothing.
                Do While InStr(Str, "</EmployerOrDeductorOrCollectDetl>", CompareMethod.Text) = 0
                    Str = sr.ReadLine
                    If Trim(Str) <> "<TDSCertificateNumber />" Then
                        sw.WriteLine(Str)
                    End If
                Loop
                sw.WriteLine(ToPAN)
                sw.WriteLine(ToName)
                If Val(Mid(GlYear, 1, 4)) < 2011 Then
                    sw.WriteLine(TToPAN)
                    sw.WriteLine(TToName)
                End If
                ' The line after the moved lines is kept only when it contains EndStr.
                Str = sr.ReadLine
                If InStr(Str, EndStr, CompareMethod.Text) Then
                    sw.WriteLine(Str)
                End If
            End If
        Loop
        sr.Close()
        sw.Close()
    End Sub
    ''' <summary>
    ''' Keeps the first five lines of each Schedule DDT entry in place and holds the next two. It
    ''' copies the rest through &lt;/TaxPayOnDividDeclarOrPaid&gt;, then writes the held pair after
    ''' it.
    ''' </summary>
    Private Sub edfunGeneral_DDT(ByVal StartStr As String, ByVal EndStr As String)
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fs_Dup As FileStream = New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As StreamWriter = New StreamWriter(fs_Dup)
        Dim sr As StreamReader = New StreamReader(fs)
        Dim Str As String
        Dim CompNo As String
        Dim UnitNo As String
        Do While sr.Peek > -1
            Str = sr.ReadLine
            ' The exact indented closing tag ends the scan without being written.
            If Str = "    </ScheduleDDT>" Then
                Exit Do
            ElseIf InStr(Str, StartStr, CompareMethod.Text) And InStr(Str, Trim(EndStr), CompareMethod.Text) = 0 Then
                sw.WriteLine(Str)
                Str = sr.ReadLine
                sw.WriteLine(Str)
                Str = sr.ReadLine
                sw.WriteLine(Str)
                Str = sr.ReadLine
                sw.WriteLine(Str)
                Str = sr.ReadLine
                sw.WriteLine(Str)
                Str = sr.ReadLine
                CompNo = Str
                Str = sr.ReadLine
                UnitNo = Str
                ' Str holds UnitNo on entry, so if that line already contains the closing tag,
                ' nothing is copied before the held pair.
                Do While InStr(Str, "</TaxPayOnDividDeclarOrPaid>", CompareMethod.Text) = 0
                    Str = sr.ReadLine
                    sw.WriteLine(Str)
                Loop
                sw.WriteLine(CompNo)
                sw.WriteLine(UnitNo)
                Str = sr.ReadLine
                ' Only a line containing EndStr is written; any other line read here is dropped.
                If InStr(Str, EndStr, CompareMethod.Text) Then
                    sw.WriteLine(Str)
                End If
            End If
        Loop
        sr.Close()
        sw.Close()
    End Sub
End Class
