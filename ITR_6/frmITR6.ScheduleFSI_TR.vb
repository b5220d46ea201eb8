' Writes the foreign-income, specified-business and foreign-tax-relief sections of an ITR XML
' return by appending lines to a companion file named ClientPath plus "_Dup". The figures come
' from ADO recordsets opened on the shared connection con and filtered by the shared Glcode.
' edfunGeneral_S works differently: it copies a marked block of lines from the file at ClientPath
' itself. Every method opens its own append stream and closes it before returning, so sections
' land in the order the methods are called. The same Ret_Taxes REB90 rows feed three layouts:
' ScheduleFSI, ScheduleFSI_2014_Details and ScheduleTR.
Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports System.DateTime
Imports System.Security.Cryptography

Partial Public Class frmITR6
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Copies the block of lines running from the first line that contains StartStr through the
    ''' next line that contains EndStr. For example, StartStr "&lt;Form16&gt;" and EndStr
    ''' "&lt;/Form16&gt;" copy the opening line, every line inside, and the closing line, and then
    ''' stop. If no end line follows, copying continues to the end of the file.
    ''' </summary>
    Private Sub edfunGeneral_S(ByVal StartStr As String, ByVal EndStr As String)
        ' Starts at 0 while the start line is still being searched for; once it is set to 1, every
        ' following line qualifies.
        Dim flg As Integer
        ' fs is the form's shared field. FileMode.Open throws if ClientPath does not exist, and
        ' closing MyReader later also closes this stream.
        fs = New FileStream(ClientPath, FileMode.Open)
        ' Append creates the file if it is absent and otherwise writes after what earlier calls
        ' have already put there.
        Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As StreamWriter = New StreamWriter(fs1)
        Dim MyReader As StreamReader = New StreamReader(fs)
        Dim lnstr As String
        Do While (MyReader.Peek > -1)
            lnstr = MyReader.ReadLine
            ' Before the block starts, a line qualifies only if it holds StartStr and lacks the
            ' trimmed EndStr. A one-line element holding both markers is therefore skipped, and
            ' the search goes on.
            If flg = 1 Then
            ElseIf InStr(lnstr, StartStr, CompareMethod.Text) <> 0 And InStr(lnstr, Trim(EndStr), CompareMethod.Text) = 0 Then
            Else
                GoTo next1
            End If
            ' Empty PANofEmployer elements are dropped anywhere inside the block. Because this
            ' check comes before the end test, such a line can never end the copy.
            If Trim(lnstr) = "<PANofEmployer />" Then
                GoTo next1
            End If
            sw.WriteLine(lnstr)
            ' The start line never contains the trimmed EndStr, so it can never end the block by
            ' itself.
            If InStr(lnstr, EndStr, CompareMethod.Text) <> 0 Then
                Exit Do
            Else
                flg = 1
            End If
next1:
        Loop
        MyReader.Close()
        sw.Close()
    End Sub
    ''' <summary>
    ''' Writes one IncSpecifiedBusiness element from the efile row of type SP35 for the current
    ''' code. If no row exists, it writes the same elements filled with zeros.
    ''' </summary>
    Private Sub edfunGeneral_New1()
        Dim rsEmp As New ADODB.Recordset
        ' A client-side cursor makes RecordCount return the real row count rather than -1.
        rsEmp.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = con
        cmd.CommandText = "select * from efile where code = ? and type = 'SP35'"
        cmd.Parameters.Append(cmd.CreateParameter("code", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 255, Trim(Glcode)))
        rsEmp.Open(cmd, , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As StreamWriter = New StreamWriter(fs1)
        Dim MyReader As StreamReader = New StreamReader(fs)
        Dim lnstr As String

        sw.WriteLine(" <IncSpecifiedBusiness>")
        If rsEmp.RecordCount > 0 Then
            ' Concatenating with "" turns a null field into an empty string, which Val reads as 0.
            ' Val also keeps only the leading number, so "12abc" becomes 12.
            sw.WriteLine("        <NetPLFrmSpecifiedBus>" & Val(rsEmp!Txt1 & "") & "</NetPLFrmSpecifiedBus>")
            sw.WriteLine("        <AddSec28to44DA>" & Val(rsEmp!Txt2 & "") & "</AddSec28to44DA>")
            sw.WriteLine("        <DedSec28to44DAOTDedSec35AD>" & Val(rsEmp!Txt3 & "") & "</DedSec28to44DAOTDedSec35AD>")
            sw.WriteLine("        <ProfitLossSpecifiedBusiness>" & Val(rsEmp!num1 & "") & "</ProfitLossSpecifiedBusiness>")
            ' The year is the first four characters of GlYear. A 2016 return gets DedSec35AD only.
            ' A 2017 return gets DedSec35AD, DedSec35AD1 and DedSec35AD1A. A 2018 or later return
            ' gets DedSec35AD1 only. Both deduction elements carry num2.
            If Val(Mid(GlYear, 1, 4)) < 2018 Then
                sw.WriteLine("        <DedSec35AD>" & Val(rsEmp!num2 & "") & "</DedSec35AD>")
            End If
            If Val(Mid(GlYear, 1, 4)) >= 2017 Then
                sw.WriteLine("        <DedSec35AD1>" & Val(rsEmp!num2 & "") & "</DedSec35AD1>")
                If Val(Mid(GlYear, 1, 4)) < 2018 Then
                    sw.WriteLine("        <DedSec35AD1A>0</DedSec35AD1A>")
                End If
            End If
            sw.WriteLine("        <ProfitLossSpecifiedBusFinal>" & Val(rsEmp!num3 & "") & "</ProfitLossSpecifiedBusFinal>")

        Else
            ' The zero branch applies the same year rules, so the set of elements is identical
            ' whether or not a row exists.
            sw.WriteLine("        <NetPLFrmSpecifiedBus>0</NetPLFrmSpecifiedBus>")
            sw.WriteLine("        <AddSec28to44DA>0</AddSec28to44DA>")
            sw.WriteLine("        <DedSec28to44DAOTDedSec35AD>0</DedSec28to44DAOTDedSec35AD>")
            sw.WriteLine("        <ProfitLossSpecifiedBusiness>0</ProfitLossSpecifiedBusiness>")
            If Val(Mid(GlYear, 1, 4)) < 2018 Then
                sw.WriteLine("        <DedSec35AD>0</DedSec35AD>")
            End If
            If Val(Mid(GlYear, 1, 4)) >= 2017 Then
                sw.WriteLine("        <DedSec35AD1>0</DedSec35AD1>")
                If Val(Mid(GlYear, 1, 4)) < 2018 Then
                    sw.WriteLine("        <DedSec35AD1A>0</DedSec35AD1A>")
                End If
            End If
            sw.WriteLine("        <ProfitLossSpecifiedBusFinal>0</ProfitLossSpecifiedBusFinal>")
        End If
        sw.WriteLine(" </IncSpecifiedBusiness>")
        MyReader.Close()
        sw.Close()
        rsEmp.Close()
        rsEmp = Nothing
    End Sub

    ''' <summary>
    ''' Writes ITRScheduleFSI with one ScheduleFSI per foreign-income row, followed by three totals.
    ''' When there are no rows, nothing at all is written, not even the wrapper.
    ''' </summary>
    Public Sub ScheduleFSI()
        Dim tot As Double = 0
        Dim totdtaa As Double = 0
        Dim totdwdtaa As Double = 0
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As StreamWriter = New StreamWriter(fs1)
        Dim MyReader As StreamReader = New StreamReader(fs)
        Dim lnstr As String
        Dim rsEmp As New ADODB.Recordset
        ' The values 3 stand for adUseClient here, and for adOpenStatic and adLockOptimistic in
        ' the Open call below. The client cursor is what makes RecordCount usable.
        rsEmp.CursorLocation = 3
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = con
        cmd.CommandText = "Select * from Ret_Taxes where code = ? and d_type = 'REB90' and name_bank <>''"
        cmd.Parameters.Append(cmd.CreateParameter("code", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 255, Trim(Glcode)))
        rsEmp.Open(cmd, , 3, 3)
        If rsEmp.RecordCount > 0 Then
            sw.WriteLine(" <ITRScheduleFSI>")
            Do While Not rsEmp.EOF
                sw.WriteLine("   <ScheduleFSI>")
                ' Text columns go through SecurityElement.Escape so that characters such as & or <
                ' cannot break the XML. Amounts go through Val, so they are always plain numbers.
                sw.WriteLine("     <CountryName>" & System.Security.SecurityElement.Escape(rsEmp!name_bank & "") & "</CountryName>")
                sw.WriteLine("     <CountryCode>" & System.Security.SecurityElement.Escape(rsEmp!add_bank1 & "") & "</CountryCode>")
                sw.WriteLine("     <TaxIdentificationNo>" & System.Security.SecurityElement.Escape(rsEmp!add_bank2 & "") & "</TaxIdentificationNo>")
                sw.WriteLine("     <IncFromHPPartBTIA>" & Val(rsEmp!nat_payment & "") & "</IncFromHPPartBTIA>")
                sw.WriteLine("     <IncBusinessPartBTIB>" & Val(rsEmp!fig_tot1 & "") & "</IncBusinessPartBTIB>")
                sw.WriteLine("     <IncCapGainPartBTIC>" & Val(rsEmp!fig_tot2 & "") & "</IncCapGainPartBTIC>")
                sw.WriteLine("     <IncOthSrcPartBTID>" & Val(rsEmp!circle & "") & "</IncOthSrcPartBTID>")
                sw.WriteLine("     <TotalCountryWise>" & Val(rsEmp!amt_recd & "") & "</TotalCountryWise>")
                sw.WriteLine("   </ScheduleFSI>")
                ' Each row's amt_recd is added to the grand total and to exactly one of the two
                ' split totals, so the grand total always equals their sum. For example, 100 with
                ' PIN 1 and 50 with PIN 0 give 150, 100 and 50.
                tot = tot + Val(rsEmp!amt_recd & "")
                If Val(rsEmp!PIN & "") = 1 Then
                    totdtaa = totdtaa + Val(rsEmp!amt_recd & "")
                Else
                    totdwdtaa = totdwdtaa + Val(rsEmp!amt_recd & "")
                End If
                rsEmp.MoveNext()
            Loop
            sw.WriteLine("   <TotalIncomeOutIndia>" & tot & "</TotalIncomeOutIndia>")
            sw.WriteLine("   <TotalIncomeOutIndiaDTAA>" & totdtaa & "</TotalIncomeOutIndiaDTAA>")
            sw.WriteLine("   <TotalIncomeOutIndiaWoDTAA>" & totdwdtaa & "</TotalIncomeOutIndiaWoDTAA>")
            sw.WriteLine(" </ITRScheduleFSI>")
        End If
        MyReader.Close()
        sw.Close()
        rsEmp.Close()
        rsEmp = Nothing
    End Sub

    ''' <summary>
    ''' From 2014: appends ScheduleFSI, one ScheduleFSIDtls for each country held as a ret_taxes
    ''' REB90 row (as ScheduleFSI reads them, with bank_amt the tax paid outside India and
    ''' last_amt the relief); nothing without rows. The DataSet is not read.
    ''' </summary>
    Public Sub ScheduleFSI_2014_Details(ByVal ds As DataSet)
        ' Writes only to the _Dup file; unlike the methods above, it neither opens ClientPath nor
        ' touches fs.
        Dim sw As StreamWriter = New StreamWriter(New FileStream(ClientPath & "_Dup", FileMode.Append))
        Dim rsEmp As New ADODB.Recordset
        ' Heads and Cols are parallel arrays, so the same index pairs an income head with the
        ' column that holds its amount.
        Dim Heads() As String = {"IncFromHP", "IncFromBusiness", "IncCapGain", "IncOthSrc"}
        Dim Cols() As String = {"nat_payment", "fig_tot1", "fig_tot2", "circle"}
        rsEmp.CursorLocation = 3
        rsEmp.Open(NewSqlCommand(con, "Select * from Ret_Taxes where code = ? and d_type = 'REB90' and name_bank <>''", Trim(Glcode)), , 3, 3)
        If rsEmp.RecordCount > 0 Then
            sw.WriteLine(" <ScheduleFSI>")
            Do While Not rsEmp.EOF
                sw.WriteLine("   <ScheduleFSIDtls>")
                sw.WriteLine("     <CountryCodeExcludingIndia>" & System.Security.SecurityElement.Escape(rsEmp("add_bank1").Value & "") & "</CountryCodeExcludingIndia>")
                sw.WriteLine("     <TaxIdentificationNo>" & System.Security.SecurityElement.Escape(rsEmp("add_bank2").Value & "") & "</TaxIdentificationNo>")
                ' For i = 1, this writes the IncFromBusiness element wrapping fig_tot1 as
                ' IncFromOutsideIndia.
                For i As Integer = 0 To 3
                    sw.WriteLine("     <" & Heads(i) & "><IncFromOutsideIndia>" & Val(rsEmp(Cols(i)).Value & "") & "</IncFromOutsideIndia></" & Heads(i) & ">")
                Next
                sw.WriteLine("     <TotalCountryWise>")
                sw.WriteLine("       <IncFromOutsideIndia>" & Val(rsEmp("amt_recd").Value & "") & "</IncFromOutsideIndia>")
                sw.WriteLine("       <TaxPaidOutsideIndia>" & Val(rsEmp("bank_amt").Value & "") & "</TaxPaidOutsideIndia>")
                sw.WriteLine("       <TaxReliefinIndia>" & Val(rsEmp("last_amt").Value & "") & "</TaxReliefinIndia>")
                sw.WriteLine("     </TotalCountryWise>")
                ' PIN 1 gives section 90. Any other value, including null, which Val reads as 0,
                ' gives 91.
                sw.WriteLine("     <DTAAReliefUs90or90A>" & IIf(Val(rsEmp("PIN").Value & "") = 1, "90", "91") & "</DTAAReliefUs90or90A>")
                sw.WriteLine("   </ScheduleFSIDtls>")
                rsEmp.MoveNext()
            Loop
            sw.WriteLine(" </ScheduleFSI>")
        End If
        sw.Close()
        rsEmp.Close()
    End Sub

    ''' <summary>
    ''' Before 2014: appends ITRScheduleTR, the relief for taxes paid outside India, from the same
    ''' REB90 rows: bank_amt the tax paid, last_amt the relief, PIN 1 a relief under section 90.
    ''' </summary>
    Public Sub ScheduleTR()
        ' Writes ITRScheduleTR from the REB90 rows, appending to the same _Dup file. When there
        ' are no rows, nothing at all is written.
        Dim sw As StreamWriter = New StreamWriter(New FileStream(ClientPath & "_Dup", FileMode.Append))
        Dim rsEmp As New ADODB.Recordset
        Dim totpaid As Double = 0, totrelief As Double = 0, totdtaa As Double = 0
        rsEmp.CursorLocation = 3
        rsEmp.Open(NewSqlCommand(con, "Select * from Ret_Taxes where code = ? and d_type = 'REB90' and name_bank <>''", Trim(Glcode)), , 3, 3)
        If rsEmp.RecordCount > 0 Then
            sw.WriteLine(" <ITRScheduleTR>")
            Do While Not rsEmp.EOF
                sw.WriteLine("   <ScheduleTR>")
                sw.WriteLine("     <CountryName>" & System.Security.SecurityElement.Escape(rsEmp("name_bank").Value & "") & "</CountryName>")
                sw.WriteLine("     <CountryCode>" & System.Security.SecurityElement.Escape(rsEmp("add_bank1").Value & "") & "</CountryCode>")
                sw.WriteLine("     <TaxIdentificationNo>" & System.Security.SecurityElement.Escape(rsEmp("add_bank2").Value & "") & "</TaxIdentificationNo>")
                sw.WriteLine("     <TaxPaidOutsideIndia>" & Val(rsEmp("bank_amt").Value & "") & "</TaxPaidOutsideIndia>")
                sw.WriteLine("     <TaxReliefAvailable>" & Val(rsEmp("last_amt").Value & "") & "</TaxReliefAvailable>")
                sw.WriteLine("     <ReliefClaimedUsSection>" & IIf(Val(rsEmp("PIN").Value & "") = 1, "90", "91") & "</ReliefClaimedUsSection>")
                sw.WriteLine("   </ScheduleTR>")
                ' Paid and relief totals sum over every row, while the DTAA total adds last_amt
                ' only for rows with PIN 1.
                totpaid = totpaid + Val(rsEmp("bank_amt").Value & "")
                totrelief = totrelief + Val(rsEmp("last_amt").Value & "")
                If Val(rsEmp("PIN").Value & "") = 1 Then totdtaa = totdtaa + Val(rsEmp("last_amt").Value & "")
                rsEmp.MoveNext()
            Loop
            sw.WriteLine("   <TotalTaxPaidOutsideIndia>" & totpaid & "</TotalTaxPaidOutsideIndia>")
            sw.WriteLine("   <TotalTaxReliefOutsideIndia>" & totrelief & "</TotalTaxReliefOutsideIndia>")
            sw.WriteLine("   <TaxReliefOutsideIndiaDTAA>" & totdtaa & "</TaxReliefOutsideIndiaDTAA>")
            ' Subtraction binds tighter than &, so the difference is computed before
            ' concatenation. Reliefs of 30 with PIN 1 and 20 with PIN 2 give totals of 50 and 30,
            ' and 20 here.
            sw.WriteLine("   <TaxReliefOutsideIndiaNotDTAA>" & totrelief - totdtaa & "</TaxReliefOutsideIndiaNotDTAA>")
            sw.WriteLine(" </ITRScheduleTR>")
        End If
        sw.Close()
        rsEmp.Close()
    End Sub

End Class
