' Rewrites the XML-style text in ClientPath into ClientPath & "_Dup" by copying chosen element
' blocks line by line and moving some of their child lines to later positions, which relies on
' each element sitting on its own line in a fixed order. Each routine reopens ClientPath from the
' start through the class field fs, appends to _Dup, and writes only the lines it matches, so the
' order in which callers invoke these routines fixes the order of the output. The block routines
' look for a line containing a start tag (ignoring case), hold some lines in locals while copying
' others, then write the held lines after a later marker and finish with the end line.
' edfunGeneral_1 and edfunGeneral_WL add single lines between blocks. ClientPath, GlYear, fs,
' TempNewCgain1 and TempNewCgain2 are class state read here.
Option Strict Off
Option Explicit On
Imports ADODB
Imports System.IO
Partial Public Class frmITR6
	Inherits System.Windows.Forms.Form
	
	
	
	''' <summary>
	''' Copies each matching block until the PartA_GEN2For6 close line. The third line of the block,
	''' and the fourth when it is not the address open tag, are written after the address block:
	''' Start, A, B, C, &lt;Addr&gt;, x, &lt;/Addr&gt;, End becomes Start, A, &lt;Addr&gt;, x,
	''' &lt;/Addr&gt;, B, C, End.
	''' </summary>
	Private Sub edfunGeneral_Share(ByVal StartStr As String, ByVal EndStr As String)
		Dim tQry As String
		Dim rs As ADODB.Recordset
		Dim FinalSTR As String
		Dim Cnt As Integer
		Dim TempStr As String
		Dim TempStr1 As String
		Dim FoundSec14 As Boolean
		Dim tBatchLib As String
		Dim ts As StreamReader
		Dim t1 As StreamWriter
		Dim myFile As FileStream
		Dim myWriter As StreamWriter
		Dim Temp As String
		Dim Temp1 As String
		Dim Temp2 As String
		Dim tgAssessYr As String
		Dim tAddress As String
		Dim tAddress1 As String
		
		tAddress = "<AddressDetail>"
		tAddress1 = "</AddressDetail>"
		
		' Val reads only leading digits, so a GlYear starting with 2018 gives 2018 and selects the
		' zip-code tag names. A GlYear that does not start with a number gives 0 and keeps the
		' older names.
		If Val(Mid(GlYear, 1, 4)) >= 2017 Then
			tAddress = "<AddressDetailWithZipCode>"
			tAddress1 = "</AddressDetailWithZipCode>"
		End If
		
		
		' FileMode.Open requires ClientPath to exist. Append creates _Dup if needed and adds after
		' whatever earlier calls wrote.
		fs = New FileStream(ClientPath, FileMode.Open)
		myFile = New FileStream(ClientPath & "_Dup", FileMode.Append)
		myWriter = New StreamWriter(myFile)
		
		ts = New StreamReader(fs)
		
		FoundSec14 = False
		' Only lines inside matched blocks reach _Dup; every other line read here is dropped.
		Do While ts.Peek() > -1
			
			Temp1 = ts.ReadLine
			' The comparison is exact, including the four leading spaces, so matching blocks after
			' the PartA_GEN2For6 close are not touched.
			If Temp1 = "    </PartA_GEN2For6>" Then
				Exit Do
			End If
			
			' With Option Strict Off, the Boolean becomes -1 or 0 and is combined bitwise with
			' InStr's position. A start found at position 5 gives 5 And -1 = 5, which counts as
			' true. If EndStr is on the same line, the result is 5 And 0 = 0, so a start line that
			' also holds the end is not treated as a block.
			If InStr(Temp1, StartStr, CompareMethod.Text) And InStr(Temp1, Trim(EndStr), CompareMethod.Text) = 0 Then
				Temp = ""
				Temp2 = ""
				
				myWriter.WriteLine(Temp1)
				
				Temp1 = ts.ReadLine
				myWriter.WriteLine(Temp1)
				
				' The third line is held in Temp and written after the address block.
				Temp1 = ts.ReadLine
				
				Temp = Temp1
				Temp1 = ts.ReadLine
				
				FoundSec14 = False
				' When the fourth line is the address open tag, FoundSec14 lets the loop below
				' write it. Otherwise that line is held in Temp2, and the open tag is written when
				' the loop reaches it.
				If Trim(Temp1) = tAddress Then
					FoundSec14 = True
				Else
					Temp2 = Temp1
				End If
				
				' Every line read is written, up to and including the one containing the address
				' close tag. The block must contain that tag, since the loop has no other exit.
				Do While InStr(Temp1, tAddress1, CompareMethod.Text) = 0
					If Trim(Temp1) = tAddress And FoundSec14 = True Then myWriter.WriteLine(Temp1)
					Temp1 = ts.ReadLine
					myWriter.WriteLine(Temp1)
				Loop 
				
				' Temp2 stays empty when the fourth line was the address tag, so this check keeps
				' a blank line out of the output.
				If Trim(Temp) <> "" Then myWriter.WriteLine(Temp)
				If Trim(Temp2) <> "" Then myWriter.WriteLine(Temp2)
				
				' The line after the moved lines is written only when it holds EndStr; any other
				' line here is dropped.
				Temp1 = ts.ReadLine
				If InStr(Temp1, EndStr, CompareMethod.Text) Then
					myWriter.WriteLine(Temp1)
				End If
			End If
		Loop 
		
		ts.Close()
		myWriter.Close()
		
	End Sub
	
	''' <summary>
	''' Copies each KeyPersons block. The name and designation lines stay first; the lines after
	''' them are held and written after the address block, so Start, N, D, P, I, <Addr>…</Addr>
	''' becomes Start, N, D, <Addr>…</Addr>, P, I. Scanning stops where edfunGeneral_Share stops.
	''' </summary>
	Private Sub edfunGeneral_Key(ByVal StartStr As String, ByVal EndStr As String)
		Dim ts As StreamReader
		Dim myWriter As StreamWriter
		Dim Temp1 As String
		Dim Held As New List(Of String)
		' Keeping the tag name without its bracket lets one value build both "<" & tAddress and
		' "</" & tAddress.
		Dim tAddress As String = "AddressDetail>"
		
		If Val(Mid(GlYear, 1, 4)) >= 2017 Then tAddress = "AddressDetailWithZipCode>"
		fs = New FileStream(ClientPath, FileMode.Open)
		myWriter = New StreamWriter(New FileStream(ClientPath & "_Dup", FileMode.Append))
		ts = New StreamReader(fs)
		
		Do While ts.Peek() > -1
			Temp1 = ts.ReadLine
			If Temp1 = "    </PartA_GEN2For6>" Then Exit Do
			' This uses the same start-without-end test as edfunGeneral_Share, so a start line
			' that already contains EndStr is passed over.
			If InStr(Temp1, StartStr, CompareMethod.Text) And InStr(Temp1, Trim(EndStr), CompareMethod.Text) = 0 Then
				myWriter.WriteLine(Temp1)
				myWriter.WriteLine(ts.ReadLine)
				myWriter.WriteLine(ts.ReadLine)
				' Held is cleared for each block, so lines from a previous block are never
				' repeated.
				Held.Clear()
				Temp1 = ts.ReadLine
				' Collection stops at the address open tag, at a line holding EndStr, or at end of
				' file, where ReadLine returns Nothing.
				Do While Temp1 IsNot Nothing AndAlso Trim(Temp1) <> "<" & tAddress And InStr(Temp1, EndStr, CompareMethod.Text) = 0
					Held.Add(Temp1)
					Temp1 = ts.ReadLine
				Loop
				' When the block has no address, nothing is copied here, and the held lines go
				' straight back after the designation in their original order.
				If Trim(Temp1) = "<" & tAddress Then
					Do While Temp1 IsNot Nothing AndAlso InStr(Temp1, "</" & tAddress, CompareMethod.Text) = 0
						myWriter.WriteLine(Temp1)
						Temp1 = ts.ReadLine
					Loop
					myWriter.WriteLine(Temp1)
					Temp1 = ts.ReadLine
				End If
				For Each Temp As String In Held
					myWriter.WriteLine(Temp)
				Next
				' Lines after the address block keep their order and follow the held lines up to
				' EndStr.
				Do While Temp1 IsNot Nothing AndAlso InStr(Temp1, EndStr, CompareMethod.Text) = 0
					myWriter.WriteLine(Temp1)
					Temp1 = ts.ReadLine
				Loop
				' The EndStr line is written unless the file ended first.
				If Temp1 IsNot Nothing Then myWriter.WriteLine(Temp1)
			End If
		Loop 
		
		ts.Close()
		myWriter.Close()
		
	End Sub
	
	''' <summary>
	''' Reorders each block that begins with StartStr. The first of four held lines follows the
	''' slump-sale section, and the other three come just before the end line. Each of the two
	''' proviso sections has its cost tags renamed and its first three lines moved after its body.
	''' Two total lines built from TempNewCgain1 and TempNewCgain2 are written before the end line.
	''' </summary>
	Private Sub edfunGeneral_LT_2013(ByVal StartStr As String, ByVal EndStr As String)
		Dim tQry As String
		Dim rs As ADODB.Recordset
		Dim FinalSTR As String
		Dim Cnt As Integer
		Dim TempStr As String
		Dim TempStr1 As String
		Dim FoundSec14 As Boolean
		Dim tBatchLib As String
		Dim ts As StreamReader
		Dim t1 As StreamWriter
		Dim myFile As FileStream
		Dim myWriter As StreamWriter
		Dim Temp As String
		Dim Temp1 As String
		Dim Temp2 As String
		Dim Temp3 As String
		Dim Temp4 As String
		Dim Temp5 As String
		Dim Temp6 As String
		Dim Temp7 As String
		Dim Temp8 As String
		Dim tgAssessYr As String
		
		fs = New FileStream(ClientPath, FileMode.Open)
		myFile = New FileStream(ClientPath & "_Dup", FileMode.Append)
		myWriter = New StreamWriter(myFile)
		
		ts = New StreamReader(fs)
		
		
		FoundSec14 = False
		Do While ts.Peek() > -1
			
			Temp1 = ts.ReadLine
			' There is no PartA stop and no end-tag exclusion here; any line containing StartStr
			' that is reached at the top of the loop starts a block.
			If InStr(Temp1, StartStr, CompareMethod.Text) Then
				myWriter.WriteLine(Temp1)
				
				Temp1 = ts.ReadLine
				Temp = Temp1
				
				Temp1 = ts.ReadLine
				Temp2 = Temp1
				
				Temp1 = ts.ReadLine
				Temp3 = Temp1
				
				Temp1 = ts.ReadLine
				Temp4 = Temp1
				
				' The fifth line is written at once, then lines are copied through the one
				' containing </CapGainSlumpSale>.
				Temp1 = ts.ReadLine
				myWriter.WriteLine(Temp1)
				
				Do While InStr(Temp1, "</CapGainSlumpSale>", CompareMethod.Text) = 0
					Temp1 = ts.ReadLine
					myWriter.WriteLine(Temp1)
				Loop 
				
				myWriter.WriteLine(Temp)
				
				Temp1 = ts.ReadLine
				myWriter.WriteLine(Temp1)
				
				Temp1 = ts.ReadLine
				myWriter.WriteLine(Temp1)
				
				' Three lines are held. The third is tested by the loop first, so if it already
				' holds </DeductSec48>, nothing more is copied.
				Temp1 = ts.ReadLine
				Temp = Temp1
				
				Temp1 = ts.ReadLine
				Temp6 = Temp1
				
				Temp1 = ts.ReadLine
				Temp8 = Temp1
				
				Do While InStr(Temp1, "</DeductSec48>", CompareMethod.Text) = 0
					Temp1 = ts.ReadLine
					' The OtherAssetNoProviso112 close ends copying before that line is written,
					' so the held lines can precede it.
					If InStr(Temp1, "</OtherAssetNoProviso112>", CompareMethod.Text) Then
						Exit Do
					End If
					' Replace acts on any text in the line, opening and closing tags alike, and is
					' case-sensitive: <AquisitCost>500</AquisitCost> becomes
					' <AquisitCostIndexed>500</AquisitCostIndexed>.
					Temp1 = Replace(Temp1, "AquisitCost", "AquisitCostIndexed")
					Temp1 = Replace(Temp1, "ImproveCost", "ImproveCostIndexed")
					myWriter.WriteLine(Temp1)
				Loop 
				
				myWriter.WriteLine(Temp)
				myWriter.WriteLine(Temp6)
				myWriter.WriteLine(Temp8)
				
				' If the loop ended on </DeductSec48> instead, the next line is read here. Either
				' way, the line written after the three held lines closes the section.
				If InStr(Temp1, "</OtherAssetNoProviso112>", CompareMethod.Text) = 0 Then Temp1 = ts.ReadLine
				myWriter.WriteLine(Temp1)
				
				Temp1 = ts.ReadLine
				myWriter.WriteLine(Temp1)
				
				Temp1 = ts.ReadLine
				myWriter.WriteLine(Temp1)
				
				Temp1 = ts.ReadLine
				Temp = Temp1
				
				Temp1 = ts.ReadLine
				Temp5 = Temp1
				
				Temp1 = ts.ReadLine
				Temp7 = Temp1
				
				Do While InStr(Temp1, "</DeductSec48>", CompareMethod.Text) = 0
					Temp1 = ts.ReadLine
					If InStr(Temp1, "</OtherAssetProviso112>", CompareMethod.Text) Then
						Exit Do
					End If
					' The proviso section gets the NoIndex suffix, while the section above got
					' Indexed.
					Temp1 = Replace(Temp1, "AquisitCost", "AquisitCostNoIndex")
					Temp1 = Replace(Temp1, "ImproveCost", "ImproveCostNoIndex")
					myWriter.WriteLine(Temp1)
				Loop 
				
				myWriter.WriteLine(Temp)
				myWriter.WriteLine(Temp5)
				myWriter.WriteLine(Temp7)
				
				If InStr(Temp1, "</OtherAssetProviso112>", CompareMethod.Text) = 0 Then Temp1 = ts.ReadLine
				myWriter.WriteLine(Temp1)
				
				' The remaining three lines held from the block start go just before the end line.
				myWriter.WriteLine(Temp2)
				myWriter.WriteLine(Temp3)
				myWriter.WriteLine(Temp4)
				
				Temp1 = ts.ReadLine
				' Totals are written only when the next line holds EndStr. TempNewCgain1 and
				' TempNewCgain2 must already hold their values before this routine runs.
				If InStr(Temp1, EndStr, CompareMethod.Text) Then
					myWriter.WriteLine("<TotalLTCGUS112Ex>" & TempNewCgain1 & "</TotalLTCGUS112Ex>")
					myWriter.WriteLine("<TotalLTCGUS112NotEx>" & TempNewCgain2 & "</TotalLTCGUS112NotEx>")
					myWriter.WriteLine(Temp1)
				End If
			End If
		Loop 
		
		ts.Close()
		myWriter.Close()
		
	End Sub
	
	''' <summary>
	''' Reorders each block that begins with StartStr. The five lines after the start line are
	''' written just before the end line, and each of two DeductSec48 sections has lines from its
	''' head moved after its close tag.
	''' </summary>
	Private Sub edfunGeneral_ST_2013(ByVal StartStr As String, ByVal EndStr As String)
		Dim tQry As String
		Dim rs As ADODB.Recordset
		Dim FinalSTR As String
		Dim Cnt As Integer
		Dim TempStr As String
		Dim TempStr1 As String
		Dim FoundSec14 As Boolean
		Dim tBatchLib As String
		Dim ts As StreamReader
		Dim t1 As StreamWriter
		Dim myFile As FileStream
		Dim myWriter As StreamWriter
		Dim Temp As String
		Dim Temp0 As String
		Dim Temp1 As String
		Dim Temp2 As String
		Dim Temp3 As String
		Dim Temp4 As String
		Dim Temp5 As String
		Dim Temp6 As String
		Dim Temp7 As String
		Dim Temp8 As String
		Dim tgAssessYr As String
		Dim Cnt1 As Double
		
		
		fs = New FileStream(ClientPath, FileMode.Open)
		myFile = New FileStream(ClientPath & "_Dup", FileMode.Append)
		myWriter = New StreamWriter(myFile)
		
		ts = New StreamReader(fs)
		
		
		FoundSec14 = False
		Do While ts.Peek() > -1
			
			Temp1 = ts.ReadLine
			If InStr(Temp1, StartStr, CompareMethod.Text) Then
				myWriter.WriteLine(Temp1)
				
				Temp1 = ts.ReadLine
				Temp0 = Temp1
				
				Temp1 = ts.ReadLine
				Temp5 = Temp1
				
				Temp1 = ts.ReadLine
				Temp6 = Temp1
				
				Temp1 = ts.ReadLine
				Temp7 = Temp1
				
				Temp1 = ts.ReadLine
				Temp8 = Temp1
				
				' The next thirteen lines are copied unchanged, so the file layout must match that
				' count exactly.
				Temp1 = ts.ReadLine
				myWriter.WriteLine(Temp1)
				
				Temp1 = ts.ReadLine
				myWriter.WriteLine(Temp1)
				
				Temp1 = ts.ReadLine
				myWriter.WriteLine(Temp1)
				
				Temp1 = ts.ReadLine
				myWriter.WriteLine(Temp1)
				
				Temp1 = ts.ReadLine
				myWriter.WriteLine(Temp1)
				
				Temp1 = ts.ReadLine
				myWriter.WriteLine(Temp1)
				
				Temp1 = ts.ReadLine
				myWriter.WriteLine(Temp1)
				
				Temp1 = ts.ReadLine
				myWriter.WriteLine(Temp1)
				
				Temp1 = ts.ReadLine
				myWriter.WriteLine(Temp1)
				
				Temp1 = ts.ReadLine
				myWriter.WriteLine(Temp1)
				
				Temp1 = ts.ReadLine
				myWriter.WriteLine(Temp1)
				
				Temp1 = ts.ReadLine
				myWriter.WriteLine(Temp1)
				
				Temp1 = ts.ReadLine
				myWriter.WriteLine(Temp1)
				
				' This section varies in shape. Example: <BalanceCG>…, L2, L3, <DeductSec48>, d,
				' </DeductSec48> comes out as <DeductSec48>, d, </DeductSec48>, <BalanceCG>…, L2,
				' L3. If the first line is not BalanceCG, it is written at once, and the next two
				' or three lines are held instead.
				Temp = ""
				Temp2 = ""
				Temp3 = ""
				Temp4 = ""
				Temp1 = ts.ReadLine
				If InStr(Trim(Temp1), "<BalanceCG>", CompareMethod.Text) Then
					Temp = Temp1
				Else
					myWriter.WriteLine(Temp1)
				End If
				
				Temp1 = ts.ReadLine
				' Each line fills the first free slot, Temp then Temp2, so held lines keep their
				' order whichever case applied.
				If Temp = "" Then
					Temp = Temp1
				Else
					Temp2 = Temp1
				End If
				
				Temp1 = ts.ReadLine
				If Temp2 = "" Then
					Temp2 = Temp1
				Else
					Temp3 = Temp1
				End If
				
				Temp1 = ts.ReadLine
				' A line that is exactly <DeductSec48> is written now; anything else is held in
				' the next free slot, Temp3 or Temp4.
				If Trim(Temp1) = "<DeductSec48>" Then
					myWriter.WriteLine(Temp1)
				Else
					If Temp3 = "" Then
						Temp3 = Temp1
					Else
						Temp4 = Temp1
					End If
				End If
				
				Do While InStr(Temp1, "</DeductSec48>", CompareMethod.Text) = 0
					Temp1 = ts.ReadLine
					myWriter.WriteLine(Temp1)
				Loop 
				
				myWriter.WriteLine(Temp)
				myWriter.WriteLine(Temp2)
				' Empty slots are skipped so no blank lines appear in place of lines that were
				' never held.
				If Temp3 <> "" Then myWriter.WriteLine(Temp3)
				If Temp4 <> "" Then myWriter.WriteLine(Temp4)
				
				Temp1 = ts.ReadLine
				myWriter.WriteLine(Temp1)
				
				Temp1 = ts.ReadLine
				myWriter.WriteLine(Temp1)
				
				Temp1 = ts.ReadLine
				myWriter.WriteLine(Temp1)
				
				' In the second section, four lines are held and written after its </DeductSec48>
				' line. The fourth held line is tested first, so copying starts after it.
				Temp1 = ts.ReadLine
				Temp = Temp1
				
				Temp1 = ts.ReadLine
				Temp2 = Temp1
				
				Temp1 = ts.ReadLine
				Temp3 = Temp1
				
				Temp1 = ts.ReadLine
				Temp4 = Temp1
				
				Do While InStr(Temp1, "</DeductSec48>", CompareMethod.Text) = 0
					Temp1 = ts.ReadLine
					myWriter.WriteLine(Temp1)
				Loop 
				
				myWriter.WriteLine(Temp)
				myWriter.WriteLine(Temp2)
				myWriter.WriteLine(Temp3)
				myWriter.WriteLine(Temp4)
				
				Temp1 = ts.ReadLine
				myWriter.WriteLine(Temp1)
				
				' Lines held since the start of the block come back in their original order just
				' before the end line.
				myWriter.WriteLine(Temp0)
				myWriter.WriteLine(Temp5)
				myWriter.WriteLine(Temp6)
				myWriter.WriteLine(Temp7)
				myWriter.WriteLine(Temp8)
				
				Temp1 = ts.ReadLine
				If InStr(Temp1, EndStr, CompareMethod.Text) Then
					myWriter.WriteLine(Temp1)
				End If
			End If
		Loop 
		
		ts.Close()
		myWriter.Close()
		
	End Sub
	''' <summary>
	''' Like edfunGeneral_ST_2013 but without the fixed thirteen lines and the variable section. Of
	''' the six lines held after the start, the first follows the slump-sale section and the other
	''' five precede the end line. The four lines heading the DeductSec48 section move after its
	''' close.
	''' </summary>
	Private Sub edfunGeneral_ST(ByVal StartStr As String, ByVal EndStr As String)
		Dim tQry As String
		Dim rs As ADODB.Recordset
		Dim FinalSTR As String
		Dim Cnt As Integer
		Dim TempStr As String
		Dim TempStr1 As String
		Dim FoundSec14 As Boolean
		Dim tBatchLib As String
		Dim ts As StreamReader
		Dim t1 As StreamWriter
		Dim myFile As FileStream
		Dim myWriter As StreamWriter
		Dim Temp As String
		Dim Temp0 As String
		Dim Temp1 As String
		Dim Temp2 As String
		Dim Temp3 As String
		Dim Temp4 As String
		Dim Temp5 As String
		Dim Temp6 As String
		Dim Temp7 As String
		Dim Temp8 As String
		Dim tgAssessYr As String
		
		
		fs = New FileStream(ClientPath, FileMode.Open)
		myFile = New FileStream(ClientPath & "_Dup", FileMode.Append)
		myWriter = New StreamWriter(myFile)
		
		ts = New StreamReader(fs)
		
		
		FoundSec14 = False
		Do While ts.Peek() > -1
			
			Temp1 = ts.ReadLine
			If InStr(Temp1, StartStr, CompareMethod.Text) Then
				myWriter.WriteLine(Temp1)
				
				Temp1 = ts.ReadLine
				Temp = Temp1
				
				Temp1 = ts.ReadLine
				Temp0 = Temp1
				
				Temp1 = ts.ReadLine
				Temp5 = Temp1
				
				Temp1 = ts.ReadLine
				Temp6 = Temp1
				
				Temp1 = ts.ReadLine
				Temp7 = Temp1
				
				' Temp8 is tested first, so copying through </CapGainSlumpSale> starts from the
				' line after it.
				Temp1 = ts.ReadLine
				Temp8 = Temp1
				
				Do While InStr(Temp1, "</CapGainSlumpSale>", CompareMethod.Text) = 0
					Temp1 = ts.ReadLine
					myWriter.WriteLine(Temp1)
				Loop 
				
				myWriter.WriteLine(Temp)
				
				Temp1 = ts.ReadLine
				myWriter.WriteLine(Temp1)
				
				Temp1 = ts.ReadLine
				myWriter.WriteLine(Temp1)
				
				Temp1 = ts.ReadLine
				Temp = Temp1
				
				Temp1 = ts.ReadLine
				Temp2 = Temp1
				
				Temp1 = ts.ReadLine
				Temp3 = Temp1
				
				Temp1 = ts.ReadLine
				Temp4 = Temp1
				
				Do While InStr(Temp1, "</DeductSec48>", CompareMethod.Text) = 0
					Temp1 = ts.ReadLine
					myWriter.WriteLine(Temp1)
				Loop 
				
				myWriter.WriteLine(Temp)
				myWriter.WriteLine(Temp2)
				myWriter.WriteLine(Temp3)
				myWriter.WriteLine(Temp4)
				
				Temp1 = ts.ReadLine
				myWriter.WriteLine(Temp1)
				
				myWriter.WriteLine(Temp0)
				myWriter.WriteLine(Temp5)
				myWriter.WriteLine(Temp6)
				myWriter.WriteLine(Temp7)
				myWriter.WriteLine(Temp8)
				
				Temp1 = ts.ReadLine
				If InStr(Temp1, EndStr, CompareMethod.Text) Then
					myWriter.WriteLine(Temp1)
				End If
			End If
		Loop 
		
		ts.Close()
		myWriter.Close()
		
	End Sub
	
	''' <summary>
	''' Follows the same sequence as edfunGeneral_LT_2013, but only three lines are held at the
	''' start and no total lines are added. Temp follows the slump-sale section, and Temp2 and Temp3
	''' precede the end line.
	''' </summary>
	Private Sub edfunGeneral_LT(ByVal StartStr As String, ByVal EndStr As String)
		Dim tQry As String
		Dim rs As ADODB.Recordset
		Dim FinalSTR As String
		Dim Cnt As Integer
		Dim TempStr As String
		Dim TempStr1 As String
		Dim FoundSec14 As Boolean
		Dim tBatchLib As String
		Dim ts As StreamReader
		Dim t1 As StreamWriter
		Dim myFile As FileStream
		Dim myWriter As StreamWriter
		Dim Temp As String
		Dim Temp1 As String
		Dim Temp2 As String
		Dim Temp3 As String
		Dim Temp5 As String
		Dim Temp6 As String
		Dim Temp7 As String
		Dim Temp8 As String
		Dim tgAssessYr As String
		
		fs = New FileStream(ClientPath, FileMode.Open)
		myFile = New FileStream(ClientPath & "_Dup", FileMode.Append)
		myWriter = New StreamWriter(myFile)
		
		ts = New StreamReader(fs)
		
		
		FoundSec14 = False
		Do While ts.Peek() > -1
			
			Temp1 = ts.ReadLine
			If InStr(Temp1, StartStr, CompareMethod.Text) Then
				myWriter.WriteLine(Temp1)
				
				Temp1 = ts.ReadLine
				Temp = Temp1
				
				Temp1 = ts.ReadLine
				Temp2 = Temp1
				
				Temp1 = ts.ReadLine
				Temp3 = Temp1
				
				Do While InStr(Temp1, "</CapGainSlumpSale>", CompareMethod.Text) = 0
					Temp1 = ts.ReadLine
					myWriter.WriteLine(Temp1)
				Loop 
				
				myWriter.WriteLine(Temp)
				
				Temp1 = ts.ReadLine
				myWriter.WriteLine(Temp1)
				
				Temp1 = ts.ReadLine
				myWriter.WriteLine(Temp1)
				
				Temp1 = ts.ReadLine
				Temp = Temp1
				
				Temp1 = ts.ReadLine
				Temp6 = Temp1
				
				Temp1 = ts.ReadLine
				Temp8 = Temp1
				
				Do While InStr(Temp1, "</DeductSec48>", CompareMethod.Text) = 0
					Temp1 = ts.ReadLine
					If InStr(Temp1, "</OtherAssetNoProviso112>", CompareMethod.Text) Then
						Exit Do
					End If
					' Cost tags in the no-proviso section get the Indexed suffix; the proviso
					' section below gets NoIndex.
					Temp1 = Replace(Temp1, "AquisitCost", "AquisitCostIndexed")
					Temp1 = Replace(Temp1, "ImproveCost", "ImproveCostIndexed")
					myWriter.WriteLine(Temp1)
				Loop 
				
				myWriter.WriteLine(Temp)
				myWriter.WriteLine(Temp6)
				myWriter.WriteLine(Temp8)
				
				Temp1 = ts.ReadLine
				myWriter.WriteLine(Temp1)
				
				Temp1 = ts.ReadLine
				myWriter.WriteLine(Temp1)
				
				Temp1 = ts.ReadLine
				myWriter.WriteLine(Temp1)
				
				Temp1 = ts.ReadLine
				Temp = Temp1
				
				Temp1 = ts.ReadLine
				Temp5 = Temp1
				
				Temp1 = ts.ReadLine
				Temp7 = Temp1
				
				Do While InStr(Temp1, "</DeductSec48>", CompareMethod.Text) = 0
					Temp1 = ts.ReadLine
					If InStr(Temp1, "</OtherAssetProviso112>", CompareMethod.Text) Then
						Exit Do
					End If
					Temp1 = Replace(Temp1, "AquisitCost", "AquisitCostNoIndex")
					Temp1 = Replace(Temp1, "ImproveCost", "ImproveCostNoIndex")
					myWriter.WriteLine(Temp1)
				Loop 
				
				myWriter.WriteLine(Temp)
				myWriter.WriteLine(Temp5)
				myWriter.WriteLine(Temp7)
				
				Temp1 = ts.ReadLine
				myWriter.WriteLine(Temp1)
				
				myWriter.WriteLine(Temp2)
				myWriter.WriteLine(Temp3)
				
				Temp1 = ts.ReadLine
				If InStr(Temp1, EndStr, CompareMethod.Text) Then
					myWriter.WriteLine(Temp1)
				End If
			End If
		Loop 
		
		ts.Close()
		myWriter.Close()
		
	End Sub
	
	''' <summary>
	''' Handles a block of repeating entries. Start, a, b, c, d, E1, E2, E3, h5, h6, h7, h8, x,
	''' &lt;/AddressDetail&gt;, F, End becomes Start, E1, E2, E3, x, &lt;/AddressDetail&gt;, h5, h6,
	''' h7, h8, F, a, b, c, d, End, with the inner pattern repeated for each entry.
	''' </summary>
	Private Sub edfunGeneral_80_2019(ByVal StartStr As String, ByVal EndStr As String)
		Dim tQry As String
		Dim rs As ADODB.Recordset
		Dim FinalSTR As String
		Dim Cnt As Integer
		Dim TempStr As String
		Dim TempStr1 As String
		Dim FoundSec14 As Boolean
		Dim tBatchLib As String
		Dim ts As StreamReader
		Dim t1 As StreamWriter
		Dim myFile As FileStream
		Dim myWriter As StreamWriter
		Dim Temp As String
		Dim Temp1 As String
		Dim Temp2 As String
		Dim Temp3 As String
		Dim Temp4 As String
		Dim Temp5 As String
		Dim Temp6 As String
		Dim Temp7 As String
		Dim Temp8 As String
		Dim tgAssessYr As String
		Dim tCnt As Integer
		
		fs = New FileStream(ClientPath, FileMode.Open)
		myFile = New FileStream(ClientPath & "_Dup", FileMode.Append)
		myWriter = New StreamWriter(myFile)
		
		ts = New StreamReader(fs)
		
		
		Temp = ""
		Temp2 = ""
		Temp3 = ""
		Temp4 = ""
		
		Do While ts.Peek() > -1
			
			Temp1 = ts.ReadLine
			If InStr(Temp1, StartStr, CompareMethod.Text) Then
				myWriter.WriteLine(Temp1)
				
				' These four lines are held across all entries and written only once every entry
				' has been copied.
				Temp = ts.ReadLine
				Temp2 = ts.ReadLine
				Temp3 = ts.ReadLine
				Temp4 = ts.ReadLine
				
				Temp1 = ts.ReadLine
				
				Do
					myWriter.WriteLine(Temp1)
					Temp1 = ts.ReadLine
					myWriter.WriteLine(Temp1)
					
					Temp1 = ts.ReadLine
					myWriter.WriteLine(Temp1)
					
					Temp1 = ts.ReadLine
					Temp5 = Temp1
					
					Temp1 = ts.ReadLine
					Temp6 = Temp1
					
					Temp1 = ts.ReadLine
					Temp7 = Temp1
					
					Temp1 = ts.ReadLine
					Temp8 = Temp1
					
					' Temp8 is tested first, then lines are copied through the one containing
					' </AddressDetail>.
					Do While InStr(Temp1, "</AddressDetail>", CompareMethod.Text) = 0
						Temp1 = ts.ReadLine
						myWriter.WriteLine(Temp1)
					Loop 
					
					myWriter.WriteLine(Temp5)
					myWriter.WriteLine(Temp6)
					myWriter.WriteLine(Temp7)
					myWriter.WriteLine(Temp8)
					
					Temp1 = ts.ReadLine
					myWriter.WriteLine(Temp1)
					
					' The line after each entry decides the next step. EndStr ends the entries;
					' anything else becomes the first line of the next entry at the top of the
					' loop.
					Temp1 = ts.ReadLine
					If InStr(Temp1, EndStr, CompareMethod.Text) Then
						Exit Do
					End If
				Loop 

				myWriter.WriteLine(Temp)
				myWriter.WriteLine(Temp2)
				myWriter.WriteLine(Temp3)
				myWriter.WriteLine(Temp4)

				' Temp1 holds the EndStr line here, because that is the inner loop's only exit.
				If InStr(Temp1, EndStr, CompareMethod.Text) Then
					myWriter.WriteLine(Temp1)
				Else
					
				End If
				tCnt = 1
				
			End If
		Loop 
		
		ts.Close()
		myWriter.Close()
		
	End Sub
	''' <summary>
	''' Appends the first line of ClientPath that contains FindStr, ignoring case, and stops.
	''' Nothing is written when no line matches.
	''' </summary>
	Private Sub edfunGeneral_1(ByVal FindStr As String)
		Dim tQry As String
		Dim rs As ADODB.Recordset
		Dim FinalSTR As String
		Dim Cnt As Integer
		Dim TempStr As String
		Dim TempStr1 As String
		Dim FoundSec14 As Boolean
		Dim tBatchLib As String
		Dim ts As StreamReader
		Dim t1 As StreamWriter
		Dim myFile As FileStream
		Dim myWriter As StreamWriter
		Dim Temp1 As String
		
		fs = New FileStream(ClientPath, FileMode.Open)
		myFile = New FileStream(ClientPath & "_Dup", FileMode.Append)
		myWriter = New StreamWriter(myFile)
		
		ts = New StreamReader(fs)
		
		Do While ts.Peek() > -1
			
			Temp1 = ts.ReadLine
			If InStr(Temp1, FindStr, CompareMethod.Text) Then
				myWriter.WriteLine(Temp1)
				Exit Do
			End If
			
		Loop 
		
		ts.Close()
		myWriter.Close()
		
	End Sub
	''' <summary>
	''' Appends FindStr itself as one line to _Dup without reading ClientPath, placing literal text
	''' between the blocks copied by the other routines.
	''' </summary>
	Private Sub edfunGeneral_WL(ByVal FindStr As String)
		
		
		Dim tQry As String
		Dim rs As ADODB.Recordset
		Dim FinalSTR As String
		Dim Cnt As Integer
		Dim TempStr As String
		Dim TempStr1 As String
		Dim FoundSec14 As Boolean
		Dim tBatchLib As String
		Dim ts As StreamReader
		Dim t1 As StreamWriter
		Dim myFile As FileStream
		Dim myWriter As StreamWriter
		Dim Temp1 As String
		Dim SecAcct As Boolean
		
		
		myFile = New FileStream(ClientPath & "_Dup", FileMode.Append)
		myWriter = New StreamWriter(myFile)
		
		myWriter.WriteLine(FindStr)
		
		myWriter.Close()
	End Sub
End Class
