' Builds an ITR-3 return as an XML file from the assessee's rows in the Jet database under
' dataPath, then reshapes that file as text. Browse proposes a file name from the PAN in ret_1.
' Generate reads the assessment year, loads the matching XSD into a DataSet, lets clsMain fill its
' tables and writes them out with WriteXml. RemoveRows_Xml then cleans the file in place,
' EditXmlFile starts a "_Dup" copy, and the edfunGeneral_* calls append chosen lines to "_Dup" in
' the order the return needs, until the last call copies "_Dup" over the file. The year's header
' pass, the closing-tag pass and Remarks then each rewrite the whole file through "_Dup" again,
' and a table1 row records the path. Every pass shares ClientPath and fs and relies on the
' indented, line-per-element layout that WriteXml produces.
Imports System.IO
Imports ADODB

Public Class frmITR3
    ''' <summary>
    ''' Path of the XML file being built. It is set from the dialog and read again from txtXML on
    ''' Generate, and every pass opens it together with the sibling ClientPath &amp; "_Dup".
    ''' </summary>
    Dim ClientPath As String

    ''' <summary>
    ''' Holds the schema loaded for the year and the data clsMain fills in; WriteXml turns it into
    ''' the first draft of the file.
    ''' </summary>
    Dim ds As New DataSet("ITR3")
    Dim FormITR3 As New DataTable
    Dim FormITR3_ROW As DataRow
    ''' <summary>
    ''' Each pass points this at a new stream on ClientPath. It is closed through the StreamReader
    ''' wrapped around it, so a pass must close its reader before the next pass can open the file
    ''' again.
    ''' </summary>
    Dim fs As FileStream

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' Returns the default file name: the trimmed pan of the ret_1 row whose code equals the
    ''' trimmed Glcode, plus "_ITR3.xml", or "ITR3.xml" when no such row exists. It opens and closes
    ''' its own connection, separate from the con used by LoadData. Example: a pan of " P1 " gives
    ''' "P1_ITR3.xml", and a null pan gives "_ITR3.xml".
    ''' </summary>
    Private Function GetPanNo() As String

        Dim strconn As String
        Dim rsrd As New ADODB.Recordset
        Dim con As New ADODB.Connection
        Dim strpan As String

        strconn = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & dataPath & "\JALRIVIATempN.mdb;"
        con.ConnectionString = strconn
        con.Open()
        ' A client-side cursor makes RecordCount the real row count. A server cursor may report
        ' -1, which would send the test below to "ITR3.xml".
        rsrd.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim cmdPan As New ADODB.Command
        cmdPan.ActiveConnection = con
        cmdPan.CommandText = "select * from ret_1 where code = ?"
        cmdPan.Parameters.Append(cmdPan.CreateParameter("code", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 255, Trim(Glcode)))
        rsrd.Open(cmdPan, Type.Missing, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsrd.RecordCount > 0 Then
            ' Appending "" turns a DBNull pan into an empty string before Trim is applied.
            strpan = Trim(rsrd.Fields("pan").Value & "") & "_ITR3.xml"
        Else
            strpan = "ITR3.xml"
        End If
        rsrd.Close()
        con.Close()
        GetPanNo = strpan

    End Function
    ''' <summary>
    ''' Fills the dialog with a proposed folder and name and copies the chosen path into txtXML;
    ''' nothing is generated here.
    ''' </summary>
    Private Sub cmdBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowse.Click
        ' These run before dataPath and Glcode are read below and in GetPanNo.
        Call GetDatabasePath()
        Call GetGlDrive()
        Call GetGlCode()

        SFD.Filter = "Xml Files(*.xml)|*.xml"
        SFD.DefaultExt = ".Xml"

        Dim ObjIniFile As New clsIniFile
        ObjIniFile.INIFileName = System.Windows.Forms.Application.StartupPath & "\Settings.ini"
        Dim strPath As String = ""
        ' An empty value means no base folder, so the proposed name then has no directory part.
        strPath = ObjIniFile.GetValue("DBTYPE", "XML")
        ObjIniFile = Nothing
        If strPath <> "" Then
            ' Starting Mid at Len(Glcode) - 6 keeps the last seven characters, so a Glcode of
            ' "AB00001234" gives the folder "0001234" under the INI path. Glcode needs at least
            ' seven characters; with fewer, the start falls to zero or below and Mid throws.
            strPath = strPath & "\" & Mid(Glcode, Len(Glcode) - 6)
            Dim dir As New DirectoryInfo(strPath)
            If dir.Exists = False Then
                ' The folder is created here so the dialog can open inside it.
                dir.Create()
            End If
            strPath = strPath & "\"
        End If
        ' Example: an INI value of "X", the Glcode above and a pan of "P1" propose
        ' "X\0001234\P1_ITR3.xml".
        SFD.FileName = strPath & GetPanNo()

        If SFD.ShowDialog = Windows.Forms.DialogResult.OK Then

            ' Generate takes ClientPath again from the text box, so a path edited or typed there
            ' is the one written.
            ClientPath = SFD.FileName

            txtXML.Text = Trim(ClientPath)
        End If
    End Sub

    Private Sub cmdGenerate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGenerate.Click

        ' Only an empty box is rejected; the path in the box is the one written.
        If Trim(txtXML.Text) = "" Then
            MsgBox("Please select the XML File Path", MsgBoxStyle.Information, "XML Generator :- ITR-3")
            txtXML.Focus()
            Exit Sub
        End If
        ClientPath = Trim(txtXML.Text)


        ' LoadData does all the work on this thread. End then stops the whole application, so the
        ' form is not shown again after a run.
        Me.Cursor = Cursors.WaitCursor
        LoadData()
        End

    End Sub

    ''' <summary>
    ''' Runs one generation: it reads the assessment year, builds and rewrites the XML, then records
    ''' the path. The connection con is opened here and stays open through CreateForm2Xml, because
    ''' Remarks queries through it; it is closed only at the end.
    ''' </summary>
    Private Sub LoadData()

        Dim rssupp As New ADODB.Recordset
        'Open database connection                                                   
        Dim StrConn As String = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & mdmain.dataPath & "\JALRIVIATempN.mdb;"
        ' con is not local. It gets this connection string on each run.
        con.ConnectionString = StrConn
        con.Open()
        rssupp.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim cmdYear As New ADODB.Command
        cmdYear.ActiveConnection = con
        cmdYear.CommandText = "select ASSYR from ret_1 where code = ?"
        cmdYear.Parameters.Append(cmdYear.CreateParameter("code", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 255, Trim(Glcode)))
        rssupp.Open(cmdYear, Type.Missing, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        ' With no ret_1 row for the code, Glyear keeps whatever value it already had, and every
        ' year branch below acts on that value.
        If rssupp.RecordCount > 0 Then
            Glyear = rssupp.Fields("ASSYR").Value
        End If
        rssupp.Close()


        ' This must run before the table1 update and before con.Close, since Remarks, reached from
        ' here, uses con.
        CreateForm2Xml()

        ' Deleting before inserting leaves one table1 row for this code, holding the latest path.
        Dim cmdDelete As New ADODB.Command
        cmdDelete.ActiveConnection = con
        cmdDelete.CommandText = "delete from Table1 where code = ?"
        cmdDelete.Parameters.Append(cmdDelete.CreateParameter("code", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 255, Trim(Glcode)))
        cmdDelete.Execute()
        Dim cmdInsert As New ADODB.Command
        cmdInsert.ActiveConnection = con
        cmdInsert.CommandText = "insert into table1 (code,filename) values (?,?)"
        cmdInsert.Parameters.Append(cmdInsert.CreateParameter("code", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 255, Trim(Glcode)))
        ' ADO rejects a zero Size for a variable-length parameter, hence the minimum of 1. The
        ' name recorded is the path the file was written to.
        cmdInsert.Parameters.Append(cmdInsert.CreateParameter("filename", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(Len(ClientPath), 1), ClientPath))
        cmdInsert.Execute()

        con.Close()

    End Sub
    ''' <summary>
    ''' Loads the XSD for Glyear into ds and adds the ITR3 row before clsMain fills the rest. Only
    ''' the four listed years have their own schema; any other value, including an empty one, falls
    ''' through to ITR3s11.xsd.
    ''' </summary>
    Private Sub CreateForm2Xml()
        If Glyear = "2007-08" Then
            ' The schema folder is dataPath with its last five characters removed, plus
            ' "\eReturn". For a dataPath of "X\Data" that gives "X\eReturn\ITR3s.xsd".
            ds.ReadXmlSchema(Strings.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ITR3s.xsd")
        ElseIf Glyear = "2008-09" Then
            ds.ReadXmlSchema(Strings.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ITR3s08.xsd")
        ElseIf Glyear = "2009-10" Then
            ds.ReadXmlSchema(Strings.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ITR3s09.xsd")
        ElseIf Glyear = "2010-11" Then
            ds.ReadXmlSchema(Strings.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ITR3s10.xsd")
        Else
            ds.ReadXmlSchema(Strings.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ITR3s11.xsd")
        End If
        ' The loaded schema must define a table named ITR3; otherwise FormITR3 is Nothing and
        ' NewRow throws.
        FormITR3 = ds.Tables("ITR3")
        FormITR3_ROW = FormITR3.NewRow
        ' Val("1") yields 1. This single row is in place before any clsMain method receives ds.
        FormITR3_ROW("ITR3_Id") = Val("1")
        FormITR3.Rows.Add(FormITR3_ROW)

        Call FillMainForm()

    End Sub
    ''' <summary>
    ''' Fills ds through clsMain, writes it to ClientPath, then reorders and rewrites the file. Each
    ''' edfunGeneral_* call below appends to "_Dup", so the order of the calls is the order of
    ''' elements in the finished return; moving a call moves its block.
    ''' </summary>
    Private Sub FillMainForm()
        Dim objMain As New clsMain

        objMain.CreationInfo_Details(ds)
        objMain.Form_ITR3_Details(ds)
        objMain.PartA_GEN1_Details(ds)
        objMain.PartB_TI_Details(ds)
        objMain.PartB_TTI_Details(ds)
        objMain.Verification_Details(ds)
        objMain.TRP_Details(ds)
        objMain.ScheduleS_Details(ds)
        objMain.ScheduleHP_Details(ds)
        objMain.ScheduleIF_Details(ds)
        objMain.ScheduleBPA_Details(ds)
        objMain.ScheduleCGFor23_Details(ds)
        objMain.ScheduleOS_Details(ds)
        objMain.ScheduleCYLA_Details(ds)
        objMain.ScheduleBFLA_Details(ds)
        ' Only 2007-08 uses ScheduleCFL_Details; every other year, 2011 and later included, uses
        ' the _2008 variant.
        If Glyear = "2007-08" Then
            objMain.ScheduleCFL_Details(ds)
        Else
            objMain.ScheduleCFL_Details_2008(ds)
        End If
        objMain.ScheduleVIA_Details(ds)
        objMain.ScheduleSPI_Details(ds)
        objMain.ScheduleSI_Details(ds)
        objMain.ScheduleEI_Details(ds)
        objMain.ScheduleIT_Details(ds)
        ' The year is the number before the hyphen. "2010-11" gives 2010, so ScheduleAIR is
        ' filled; "2011-12" gives 2011, so it is left out. The same test guards the AIR copy
        ' further down.
        If Val(Mid(Glyear, 1, 4)) < 2011 Then
            objMain.ScheduleAIR_Details(ds)
        End If
        objMain.ScheduleTDS1_Details(ds)
        objMain.ScheduleTDS2_Details(ds)

        ' WriteXml replaces any file already at ClientPath. The passes below read this output line
        ' by line.
        ds.WriteXml(ClientPath)

        ' Cleans the file in place first, because the later markers match the cleaned text, such
        ' as tags whose xmlns attribute has been removed.
        Call RemoveRows_Xml()
        ' Starts a new "_Dup" with the head of the file, up to the PersonalInfo start tag. Every
        ' edfunGeneral_* call below appends to it.
        Call EditXmlFile()

        ' edfunGeneral_2 copies the first span running from a line that contains its first marker
        ' to a line that contains its second. edfunGeneral_1 copies the single first line that
        ' contains its marker. Both match markers as substrings, ignoring case.
        Call edfunGeneral_2("<AssesseeName>", "</AssesseeName>")
        Call edfunGeneral_1("<PAN>")
        ' This one span takes the address lines from Address through PinCode. Phone, MobileNo and
        ' EmailAddress follow, and then the Address closing line.
        Call edfunGeneral_2("<Address>", "</PinCode>")
        Call edfunGeneral_2("<Phone>", "</Phone>")
        ' The MobileNo line is taken only for 2011 and later years.
        If Val(Mid(Glyear, 1, 4)) >= 2011 Then
            Call edfunGeneral_1("<MobileNo>")
        End If
        Call edfunGeneral_1("<EmailAddress>")
        Call edfunGeneral_1("</Address>")
        Call edfunGeneral_2("<DOB>", "</Status>")
        Call edfunGeneral_1("</PersonalInfo>")

        Call edfunGeneral_2("<FilingStatus>", "</IncomeFromHP>")
        Call edfunGeneral_2("<ProfBusGain>", "</ProfBusGain>")
        Call edfunGeneral_1("<CapGain>")
        Call edfunGeneral_2("<ShortTerm>", "</ShortTerm>")
        Call edfunGeneral_2("<LongTerm>", "</TotalCapGains>")
        ' A span may cross element boundaries; this one runs from the CapGain closing line to the
        ' IncFromOS closing line.
        Call edfunGeneral_2("</CapGain>", "</IncFromOS>")

        Call edfunGeneral_2("<TotalTI>", "</LossesOfCurrentYearCarriedFwd>")
        Call edfunGeneral_2("</PartB-TI>", "<ComputationOfTaxLiability>")
        Call edfunGeneral_2("<TaxPayableOnTI>", "</TaxPayableOnTI>")
        Call edfunGeneral_2("<RebateUs88E>", "</GrossTaxLiability>")
        Call edfunGeneral_2("<TaxRelief>", "</TaxRelief>")
        Call edfunGeneral_1("<NetTaxLiability>")
        Call edfunGeneral_2("<IntrstPay>", "</IntrstPay>")
        Call edfunGeneral_1("<AggregateTaxInterestLiability>")
        Call edfunGeneral_1("</ComputationOfTaxLiability>")
        Call edfunGeneral_1("<TaxPaid>")
        Call edfunGeneral_2("<TaxesPaid>", "</TaxesPaid>")
        ' Writes the BalTaxPayable line found directly after the TaxPaid start line, so here it
        ' lands after the TaxesPaid block.
        Call edfunGeneral_BAL("</BalTaxPayable>")
        Call edfunGeneral_1("</TaxPaid>")
        Call edfunGeneral_2("<Refund>", "</Refund>")
        Call edfunGeneral_1("</PartB_TTI>")

        ' The space before ">" matches the form a start tag takes once RemoveRows_Xml has removed
        ' its xmlns attribute.
        Call edfunGeneral_1("<Verification >")
        Call edfunGeneral_2("<Declaration>", "</Declaration>")
        Call edfunGeneral_2("<Place>", "</Date>")
        Call edfunGeneral_1("</Verification>")

        Call edfunGeneral_2("<TaxReturnPreparer >", "</TaxReturnPreparer>")

        ' The leading spaces are part of the marker, so only a line at that indentation matches:
        ' the ScheduleS start at four spaces and each Salaries block at six.
        Call edfunGeneral_1("    <ScheduleS >")
        Call edfunGeneral_S("      <Salaries>", "      </Salaries>")
        Call edfunGeneral_1("<TotIncUnderHeadSalaries>")
        Call edfunGeneral_1("</ScheduleS>")


        Call edfunGeneral_1("<ScheduleHP >")
        ' Copies each PropertyDetails block with its AddressDetail part moved ahead of the lines
        ' that come before it.
        Call edfunGeneral_H("<PropertyDetails>", "</PropertyDetails>")
        Call edfunGeneral_2("<RentOfEarlierYrSec25AandAA>", "</TotalIncomeChargeableUnHP>")
        Call edfunGeneral_1("</ScheduleHP>")

        Call edfunGeneral_1("<ScheduleIF >")
        Call edfunGeneral_2("<PartnerFirmDetails>", "</PartnerFirmDetails>")
        Call edfunGeneral_2("<TotalProfitShareAmt>", "</TotalFirmCapBalOn31Mar>")
        Call edfunGeneral_1("</ScheduleIF>")

        Call edfunGeneral_2("<ScheduleBPA >", "</ScheduleBPA>")

        Call edfunGeneral_1("<ScheduleCGFor23 >")
        ' Both calls copy every capital gain block, with some lines moved to other positions; see
        ' edfunGeneral_ST and edfunGeneral_LT.
        Call edfunGeneral_ST("<ShortTermCapGainFor23>", "</ShortTermCapGainFor23>")
        Call edfunGeneral_LT("<LongTermCapGain23>", "</LongTermCapGain23>")
        Call edfunGeneral_1("</TotScheduleCGFor23>")
        Call edfunGeneral_2("<AccruOrRecOfCG>", "</ScheduleCGFor23>")

        Call edfunGeneral_1("<ScheduleOS >")
        Call edfunGeneral_2("<IncOthThanOwnRaceHorse>", "</TotalOSGross>")
        Call edfunGeneral_2("<Deductions>", "</Deductions>")
        Call edfunGeneral_1("<BalanceNoRaceHorse>")
        Call edfunGeneral_1("</IncOthThanOwnRaceHorse>")
        Call edfunGeneral_2("<WinLottRacePuzz>", "</TotOthSrcNoRaceHorse>")
        Call edfunGeneral_2("<IncFromOwnHorse>", "</IncFromOwnHorse>")
        Call edfunGeneral_1("</ScheduleOS>")


        Call edfunGeneral_2("<ScheduleCYLA >", "</ScheduleCYLA>")
        ' The BFLA rows are copied with several current-year tags dropped and IncCYLA renamed to
        ' IncBFLA.
        Call edfunGeneral_BFLA("<ScheduleBFLA >", "</ScheduleBFLA>")
        Call edfunGeneral_2("<ScheduleCFL >", "</ScheduleCFL>")

        Call edfunGeneral_2("<ScheduleVIA >", "</Section80QQB>")
        Call edfunGeneral_2("<TotalChapVIADeductions>", "</ScheduleVIA>")


        Call edfunGeneral_2("<ScheduleSPI >", "</ScheduleSPI>")

        Call edfunGeneral_1("<ScheduleSI >")
        ' edfunGeneral_S is reused here with markers that have no leading spaces, so
        ' SplCodeRateTax blocks match at any depth.
        Call edfunGeneral_S("<SplCodeRateTax>", "</SplCodeRateTax>")
        Call edfunGeneral_1("</TotSplRateIncTax>")
        Call edfunGeneral_1("</ScheduleSI>")

        Call edfunGeneral_2("<ScheduleEI >", "</ScheduleEI>")
        If Val(Mid(Glyear, 1, 4)) < 2011 Then
            Call edfunGeneral_2("<ScheduleAIR >", "</ScheduleAIR>")
        End If

        Call edfunGeneral_1("<ScheduleIT >")
        ' Copies each TaxPayment block, moving its first four lines behind the bank part for years
        ' before 2011.
        Call edfunGeneral_IT("<TaxPayment>", "</TaxPayment>")
        Call edfunGeneral_1("</ScheduleIT>")

        Call edfunGeneral_1("<ScheduleTDS1 >")
        ' Both TDS calls copy every block, with the leading lines written after the
        ' EmployerOrDeductorOrCollectDetl part.
        Call edfunGeneral_TDS1("<TDSonSalary>", "</TDSonSalary>")
        Call edfunGeneral_1("</ScheduleTDS1>")

        Call edfunGeneral_1("<ScheduleTDS2 >")
        Call edfunGeneral_TDS2("<TDSonOthThanSal>", "</TDSonOthThanSal>")
        Call edfunGeneral_1("</ScheduleTDS2>")


        ' Passing True makes this last append copy "_Dup" over ClientPath and delete "_Dup". The
        ' reordered text becomes the file, and everything after works on that result.
        Call edfunGeneral_2("</ITR3>", "</ITR>", True)

        ' Rewrites the root start tag for the year and prefixes every other tag with ITRForm:. As
        ' with the schema, any year not listed gets the 2011 header.
        If Glyear = "2007-08" Then
            Call edfunGeneral_ITR()
        ElseIf Glyear = "2008-09" Then
            Call edfunGeneral_ITR_2008()
        ElseIf Glyear = "2009-10" Then
            Call edfunGeneral_ITR_2009()
        ElseIf Glyear = "2010-11" Then
            Call edfunGeneral_ITR_2010()
        Else
            Call edfunGeneral_ITR_2011()
        End If

        ' Must run after the header pass, because it repairs the "<ITRForm:/" closing tags that
        ' pass produces.
        Call edfunGeneral_ITR1()

        ' Runs last, so the appended comment is not touched by the tag prefixing in the header
        ' pass.
        Call Remarks()

        MsgBox("XMl File has been created at " & ClientPath, MsgBoxStyle.Information, "XML Generator :- ITR-3")

    End Sub
    ''' <summary>
    ''' Scans for a line containing "&lt;TaxPaid&gt;" and checks only the line right after it. If
    ''' that line contains StartStr, it is appended and the scan stops; otherwise the scan moves on
    ''' to later TaxPaid lines. "&lt;/TaxPaid&gt;" never matches, because "&lt;TaxPaid&gt;" is not a
    ''' substring of it.
    ''' </summary>
    Private Sub edfunGeneral_BAL(ByVal StartStr As String)

        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs1)
        Dim sr As New StreamReader(fs)
        Dim DirectData As String


        Do While sr.Peek() > -1

            DirectData = sr.ReadLine
            If InStr(DirectData, "<TaxPaid>", CompareMethod.Text) Then
                DirectData = sr.ReadLine
                If InStr(DirectData, StartStr, CompareMethod.Text) Then
                    sw.WriteLine(DirectData)
                    Exit Do
                End If
            End If

        Loop

        sr.Close()
        sw.Close()

    End Sub
    ''' <summary>
    ''' Turns the "&lt;ITRForm:/name&gt;" closing tags made by the header pass into
    ''' "&lt;/ITRForm:name&gt;", gives the root and the ITR3 element their own prefixes, and copies
    ''' the result back over ClientPath.
    ''' </summary>
    Private Sub edfunGeneral_ITR1()

        Dim DirectData As String
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs1)
        Dim sr As New StreamReader(fs)

        While sr.Peek() > -1

            DirectData = sr.ReadLine

            ' These three tests compare whole lines, so they match only at exactly this
            ' indentation: none for the root closing line, two spaces for the ITR3 lines.
            If DirectData = "<ITRForm:/ITR>" Then
                DirectData = "</ITRETURN:ITR>"
            End If
            If DirectData = "  <ITRForm:ITR3>" Then
                DirectData = "  <ITR3FORM:ITR3>"
            End If
            If DirectData = "  <ITRForm:/ITR3>" Then
                DirectData = "  </ITR3FORM:ITR3>"
            End If
            ' Example: "<ITRForm:PAN>v<ITRForm:/PAN>" becomes "<ITRForm:PAN>v</ITRForm:PAN>". The
            ' lines renamed above contain no "<ITRForm:/", so this Replace leaves them unchanged.
            sw.WriteLine(Replace(DirectData, "<ITRForm:/", "</ITRForm:"))

        End While

        sr.Close()
        sw.Close()

        ' Copying and then deleting replaces ClientPath with "_Dup" and removes "_Dup", so the
        ' next pass that appends to "_Dup" starts from an empty file.
        Dim FileC As New FileInfo(ClientPath & "_Dup")
        Dim NewFile As FileInfo
        NewFile = FileC.CopyTo(ClientPath, True)

        FileC.Delete()
    End Sub
    ''' <summary>
    ''' Keeps the first line, writes a fixed root start tag with the 2007-08 namespaces, drops the
    ''' original second line, and prefixes every "&lt;" in the remaining lines with "ITRForm:".
    ''' </summary>
    Private Sub edfunGeneral_ITR()

        Dim DirectData As String
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs1)
        Dim sr As New StreamReader(fs)

        DirectData = sr.ReadLine()
        sw.WriteLine(DirectData)

        DirectData = "<ITRETURN:ITR xmlns=""http://incometaxindiaefiling.gov.in/main"" xmlns:ITR3FORM=""http://incometaxindiaefiling.gov.in/ITR3"" xmlns:ITR3FORM2=""http://incometaxindiaefiling.gov.in/ITR3"" xmlns:ITRETURN=""http://incometaxindiaefiling.gov.in/main"" xmlns:ITRForm=""http://incometaxindiaefiling.gov.in/master"" xmlns:ITRForm2=""http://incometaxindiaefiling.gov.in/master"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xsi:schemaLocation=""http://incometaxindiaefiling.gov.in/main ITRMain.xsd"" > "

        sw.WriteLine(DirectData)

        ' This read discards the second line, the root start tag written by WriteXml, which the
        ' fixed tag above replaces.
        DirectData = sr.ReadLine()
        While sr.Peek() > -1
            DirectData = sr.ReadLine
            ' Every "<" on the line is prefixed, closing tags included, so "<PAN>v</PAN>" becomes
            ' "<ITRForm:PAN>v<ITRForm:/PAN>". edfunGeneral_ITR1 repairs that later.
            sw.WriteLine(Replace(DirectData, "<", "<ITRForm:"))
        End While

        sr.Close()
        sw.Close()

        Dim FileC As New FileInfo(ClientPath & "_Dup")
        Dim NewFile As FileInfo
        NewFile = FileC.CopyTo(ClientPath, True)

        FileC.Delete()
    End Sub
    ''' <summary>
    ''' Same steps as edfunGeneral_ITR, with the header for 2008-09.
    ''' </summary>
    Private Sub edfunGeneral_ITR_2008()

        Dim DirectData As String
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs1)
        Dim sr As New StreamReader(fs)

        DirectData = sr.ReadLine()
        sw.WriteLine(DirectData)

        DirectData = "<ITRETURN:ITR xsi:schemaLocation=""http://incometaxindiaefiling.gov.in/main ITRMain08.xsd"" xmlns:ITR1FORM=""http://incometaxindiaefiling.gov.in/ITR1"" xmlns:ITR2FORM=""http://incometaxindiaefiling.gov.in/ITR2"" xmlns:ITR3FORM=""http://incometaxindiaefiling.gov.in/ITR3"" xmlns:ITR4FORM=""http://incometaxindiaefiling.gov.in/ITR4"" xmlns:ITRETURN=""http://incometaxindiaefiling.gov.in/main"" xmlns:ITRForm=""http://incometaxindiaefiling.gov.in/master"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" > "

        sw.WriteLine(DirectData)

        DirectData = sr.ReadLine()
        While sr.Peek() > -1
            DirectData = sr.ReadLine
            sw.WriteLine(Replace(DirectData, "<", "<ITRForm:"))
        End While

        sr.Close()
        sw.Close()

        Dim FileC As New FileInfo(ClientPath & "_Dup")
        Dim NewFile As FileInfo
        NewFile = FileC.CopyTo(ClientPath, True)

        FileC.Delete()
    End Sub
    ''' <summary>
    ''' Same steps as edfunGeneral_ITR_2010, with the header used for 2011 and for any year not
    ''' listed.
    ''' </summary>
    Private Sub edfunGeneral_ITR_2011()

        Dim DirectData As String
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs1)
        Dim sr As New StreamReader(fs)

        DirectData = sr.ReadLine()
        ' The original first line is read and discarded, and a fixed UTF-8 declaration is written
        ' in its place.
        DirectData = "<?xml version=""1.0"" encoding=""UTF-8"" ?>"
        sw.WriteLine(DirectData)
        DirectData = "<ITRETURN:ITR xmlns:ITR1FORM=""http://incometaxindiaefiling.gov.in/ITR1"" xmlns:ITR2FORM=""http://incometaxindiaefiling.gov.in/ITR2"" xmlns:ITR3FORM=""http://incometaxindiaefiling.gov.in/ITR3"" xmlns:ITR4FORM=""http://incometaxindiaefiling.gov.in/ITR4"" xmlns:ITR4SFORM=""http://incometaxindiaefiling.gov.in/ITR4S"" xmlns:ITRETURN=""http://incometaxindiaefiling.gov.in/main"" xmlns:ITRForm=""http://incometaxindiaefiling.gov.in/master"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xsi:schemaLocation=""http://incometaxindiaefiling.gov.in/main C:\DOCUME~1\DEVUSR~1\Desktop\schemalatest\UPDATE~1\AY11-12\ITRMain11.xsd"">"

        sw.WriteLine(DirectData)

        DirectData = sr.ReadLine()
        While sr.Peek() > -1
            DirectData = sr.ReadLine
            sw.WriteLine(Replace(DirectData, "<", "<ITRForm:"))
        End While

        sr.Close()
        sw.Close()

        Dim FileC As New FileInfo(ClientPath & "_Dup")
        Dim NewFile As FileInfo
        NewFile = FileC.CopyTo(ClientPath, True)

        FileC.Delete()
    End Sub
    ''' <summary>
    ''' Like edfunGeneral_ITR, except that it replaces the first line with a fixed UTF-8 declaration
    ''' and writes the 2010-11 header.
    ''' </summary>
    Private Sub edfunGeneral_ITR_2010()

        Dim DirectData As String
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs1)
        Dim sr As New StreamReader(fs)

        DirectData = sr.ReadLine()
        DirectData = "<?xml version=""1.0"" encoding=""UTF-8""?>"
        sw.WriteLine(DirectData)
        DirectData = "<ITRETURN:ITR xsi:schemaLocation=""http://incometaxindiaefiling.gov.in/main ITRMain10.xsd"" xmlns:ITR1FORM=""http://incometaxindiaefiling.gov.in/ITR1"" xmlns:ITR2FORM=""http://incometaxindiaefiling.gov.in/ITR2"" xmlns:ITR3FORM=""http://incometaxindiaefiling.gov.in/ITR3"" xmlns:ITR4FORM=""http://incometaxindiaefiling.gov.in/ITR4"" xmlns:ITRETURN=""http://incometaxindiaefiling.gov.in/main"" xmlns:ITRForm=""http://incometaxindiaefiling.gov.in/master"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" > "

        sw.WriteLine(DirectData)

        DirectData = sr.ReadLine()
        While sr.Peek() > -1
            DirectData = sr.ReadLine
            sw.WriteLine(Replace(DirectData, "<", "<ITRForm:"))
        End While

        sr.Close()
        sw.Close()

        Dim FileC As New FileInfo(ClientPath & "_Dup")
        Dim NewFile As FileInfo
        NewFile = FileC.CopyTo(ClientPath, True)

        FileC.Delete()
    End Sub
    ''' <summary>
    ''' Same steps as edfunGeneral_ITR, with the header for 2009-10.
    ''' </summary>
    Private Sub edfunGeneral_ITR_2009()

        Dim DirectData As String
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs1)
        Dim sr As New StreamReader(fs)

        DirectData = sr.ReadLine()
        sw.WriteLine(DirectData)

        DirectData = "<ITRETURN:ITR xsi:schemaLocation=""http://incometaxindiaefiling.gov.in/main ITRMain09.xsd"" xmlns:ITR1FORM=""http://incometaxindiaefiling.gov.in/ITR1"" xmlns:ITR2FORM=""http://incometaxindiaefiling.gov.in/ITR2"" xmlns:ITR3FORM=""http://incometaxindiaefiling.gov.in/ITR3"" xmlns:ITR4FORM=""http://incometaxindiaefiling.gov.in/ITR4"" xmlns:ITRETURN=""http://incometaxindiaefiling.gov.in/main"" xmlns:ITRForm=""http://incometaxindiaefiling.gov.in/master"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" > "

        sw.WriteLine(DirectData)

        DirectData = sr.ReadLine()
        While sr.Peek() > -1
            DirectData = sr.ReadLine
            sw.WriteLine(Replace(DirectData, "<", "<ITRForm:"))
        End While

        sr.Close()
        sw.Close()

        Dim FileC As New FileInfo(ClientPath & "_Dup")
        Dim NewFile As FileInfo
        NewFile = FileC.CopyTo(ClientPath, True)

        FileC.Delete()
    End Sub
    ''' <summary>
    ''' Rewrites the WriteXml output in place through a new "_Dup": it renames NewDataSet to ITR,
    ''' removes two xmlns attributes and cuts the time off date values. Any old "_Dup" is deleted
    ''' first, because CreateNew fails if the file already exists.
    ''' </summary>
    Private Sub RemoveRows_Xml()

        Dim inStream As New FileStream(ClientPath, FileMode.Open)
        Dim p As New FileInfo(ClientPath & "_Dup")
        If p.Exists = True Then
            p.Delete()
        End If

        Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.CreateNew)
        Dim sw As New StreamWriter(fs1)
        Dim sr As New StreamReader(inStream)
        Dim Pos As Integer
        Dim Pos1 As Integer
        Dim StartStr As String
        Dim EndStr As String
        Dim DirectData As String
        StartStr = "xmlns=""http://incometaxindiaefiling.gov.in/ITR3"""
        EndStr = "xmlns=""http://incometaxindiaefiling.gov.in/master"""

        While sr.Peek() > -1

            DirectData = sr.ReadLine

            ' Applied to every line, so the root tags become <ITR> and </ITR>; the final
            ' edfunGeneral_2 call in FillMainForm copies up to that closing tag.
            If InStr(DirectData, "NewDataSet", CompareMethod.Text) Then
                DirectData = Replace(DirectData, "NewDataSet", "ITR")
            End If

            If DirectData <> "<NewDataSet>" And DirectData <> "</NewDataSet>" Then

                ' Only the attribute text is removed; the space before it stays, so a start tag
                ' carrying this xmlns ends up as, for example, "<ScheduleS >", which is the form
                ' several markers in FillMainForm expect.
                If InStr(DirectData, StartStr, CompareMethod.Text) <> 0 Then

                    DirectData = Replace(DirectData, StartStr, "")

                End If
                If InStr(DirectData, EndStr, CompareMethod.Text) <> 0 Then

                    DirectData = Replace(DirectData, EndStr, "")

                End If
                If InStr(DirectData, "NewDataSet", CompareMethod.Text) <> 0 Then

                    DirectData = Replace(DirectData, "NewDataSet ", "ITRETURN:ITR")

                End If

                ' The text from "T00:" up to the next "<" is cut, so
                ' "<DOB>yyyy-mm-ddT00:00:00</DOB>" becomes "<DOB>yyyy-mm-dd</DOB>". Only the first
                ' such value on a line is cut.
                If InStr(DirectData, "T00:00:00", CompareMethod.Text) Then
                    Pos = InStr(DirectData, "T00:", CompareMethod.Text)
                    Pos1 = InStr(Pos, DirectData, "<", CompareMethod.Text)
                    DirectData = Mid(DirectData, 1, Pos - 1) & Mid(DirectData, Pos1)
                    sw.WriteLine(DirectData)
                Else
                    sw.WriteLine(DirectData)
                End If

            End If

        End While

        sr.Close()
        sw.Close()

        Dim FileC As New FileInfo(ClientPath & "_Dup")
        Dim NewFile As FileInfo
        NewFile = FileC.CopyTo(ClientPath, True)

        FileC.Delete()

    End Sub
    ''' <summary>
    ''' Starts the new "_Dup" with every line of ClientPath up to and including the first line that
    ''' contains "&lt;PersonalInfo&gt;". ClientPath itself stays whole, as the source the
    ''' edfunGeneral_* calls read, and "_Dup" is left in place rather than copied back.
    ''' </summary>
    Private Sub EditXmlFile()
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim p As New FileInfo(ClientPath & "_Dup")
        If p.Exists = True Then
            p.Delete()
        End If
        Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.CreateNew)
        Dim sw As New StreamWriter(fs1)
        Dim sr As New StreamReader(fs)
        Dim DirectData As String

        While sr.Peek() > -1

            DirectData = sr.ReadLine

            If InStr(DirectData, "<PersonalInfo>", CompareMethod.Text) Then
                sw.WriteLine(DirectData)
                Exit While
            Else
                sw.WriteLine(DirectData)
            End If

        End While

        sr.Close()
        sw.Close()
    End Sub
    ''' <summary>
    ''' Appends to "_Dup" the first span of ClientPath, from a line containing StartStr through the
    ''' next line containing EndStr; any later span is ignored. If StartStr is missing nothing is
    ''' written, and if no EndStr follows the copy runs to the end of the file. Example:
    ''' "&lt;Place&gt;" and "&lt;/Date&gt;" copy the Place line, anything in between, and the Date
    ''' line.
    ''' </summary>
    Private Sub edfunGeneral_2(ByVal StartStr As String, ByVal EndStr As String, Optional ByVal flg As Boolean = False)
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs1)
        Dim sr As New StreamReader(fs)
        Dim DirectData As String
        Dim EndValue As Integer

        While sr.Peek() > -1

            DirectData = sr.ReadLine

            ' EndValue stays 0 until the start line is found and is 1 inside the span. Before the
            ' start, any line without StartStr is skipped.
            If EndValue <> 1 Then

                If InStr(DirectData, StartStr, CompareMethod.Text) = 0 Then
                    GoTo Line1
                End If

            End If

            sw.WriteLine(DirectData)

            ' A line that holds both markers, such as "<Phone>x</Phone>" with the two given, is
            ' written on its own and ends the call.
            If InStr(DirectData, EndStr, CompareMethod.Text) <> 0 Then

                GoTo Line2

            Else

                EndValue = 1

            End If

Line1:
        End While
Line2:
        sr.Close()
        sw.Close()

        ' Only the final call passes True. The assembled "_Dup" then replaces ClientPath and is
        ' deleted.
        If flg = True Then
            Dim FileC As New FileInfo(ClientPath & "_Dup")
            Dim NewFile As FileInfo
            NewFile = FileC.CopyTo(ClientPath, True)

            FileC.Delete()

        End If

    End Sub
    ''' <summary>
    ''' For each line containing StartStr, it holds the three lines that follow (two when the third
    ''' is already "&lt;AddressDetail&gt;"). It then copies the lines through
    ''' "&lt;/AddressDetail&gt;", writes the held lines after them without the blank ones, and
    ''' copies on through "&lt;/Rentdetails&gt;". The next line is written only if it contains
    ''' EndStr. The scan ends at the line "    &lt;/ScheduleHP&gt;", four spaces included.
    ''' </summary>
    Private Sub edfunGeneral_H(ByVal StartStr As String, ByVal EndStr As String)
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs1)
        Dim sr As New StreamReader(fs)
        Dim DirectData As String
        Dim EndValue As Integer
        Dim PancwData As String
        Dim StateCodeData As String
        Dim CountryCodeData As String
        Dim CP2 As Boolean = False

        Do While sr.Peek() > -1

            DirectData = sr.ReadLine
            If DirectData = "    </ScheduleHP>" Then Exit Do

            If InStr(DirectData, StartStr, CompareMethod.Text) Then

                PancwData = ""
                StateCodeData = ""
                CountryCodeData = ""

                sw.WriteLine(DirectData)
                DirectData = sr.ReadLine

                PancwData = DirectData

                DirectData = sr.ReadLine
                StateCodeData = DirectData

                DirectData = sr.ReadLine
                CP2 = False
                ' When the third line is the AddressDetail start, it is not held; the loop below
                ' writes it on its first turn, so it still opens the copied block.
                If Trim(DirectData) = "<AddressDetail>" Then CP2 = True Else CountryCodeData = DirectData

                While InStr(DirectData, "</AddressDetail>", CompareMethod.Text) = 0

                    If Trim(DirectData) = "<AddressDetail>" And CP2 = True Then sw.WriteLine(DirectData)
                    DirectData = sr.ReadLine
                    sw.WriteLine(DirectData)

                End While

                If Trim(PancwData) <> "" Then sw.WriteLine(PancwData)
                If Trim(StateCodeData) <> "" Then sw.WriteLine(StateCodeData)
                If Trim(CountryCodeData) <> "" Then sw.WriteLine(CountryCodeData)

                ' Starts from the "</AddressDetail>" line already written, so copying resumes with
                ' the line after it.
                While InStr(DirectData, "</Rentdetails>", CompareMethod.Text) = 0
                    DirectData = sr.ReadLine
                    sw.WriteLine(DirectData)

                End While

                DirectData = sr.ReadLine
                If InStr(DirectData, EndStr, CompareMethod.Text) Then
                    sw.WriteLine(DirectData)
                End If

                EndValue = 1

            End If


        Loop

        sr.Close()
        sw.Close()

    End Sub
    ''' <summary>
    ''' For each TaxPayment block, it holds the four lines after the start line. Before 2011, the
    ''' lines up to "&lt;/NameOfBankAndBranch&gt;" are copied first and the four held lines follow
    ''' them; from 2011, the four are written straight back in their original order. The next line
    ''' is written only if it contains EndStr, and the scan stops at "    &lt;/ScheduleIT&gt;".
    ''' </summary>
    Private Sub edfunGeneral_IT(ByVal StartStr As String, ByVal EndStr As String)
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs1)
        Dim sr As New StreamReader(fs)
        Dim DirectData As String
        Dim TinCwData As String
        Dim CompanyNameData As String
        Dim BankNameData As String
        Dim BSRCdDateData As String

        Do While sr.Peek() > -1

            DirectData = sr.ReadLine

            If DirectData = "    </ScheduleIT>" Then Exit Do

            If InStr(DirectData, StartStr, CompareMethod.Text) Then

                sw.WriteLine(DirectData)
                DirectData = sr.ReadLine

                TinCwData = DirectData

                DirectData = sr.ReadLine
                CompanyNameData = DirectData

                DirectData = sr.ReadLine
                BankNameData = DirectData

                DirectData = sr.ReadLine
                BSRCdDateData = DirectData

                ' "2010-11" gives 2010, so the lines are reordered; "2011-12" gives 2011, so they
                ' are not.
                If Val(Mid(Glyear, 1, 4)) < 2011 Then
                    While InStr(DirectData, "</NameOfBankAndBranch>", CompareMethod.Text) = 0
                        DirectData = sr.ReadLine
                        sw.WriteLine(DirectData)
                    End While
                End If
                sw.WriteLine(TinCwData)
                sw.WriteLine(CompanyNameData)
                sw.WriteLine(BankNameData)
                sw.WriteLine(BSRCdDateData)
                DirectData = sr.ReadLine
                If InStr(DirectData, EndStr, CompareMethod.Text) Then
                    sw.WriteLine(DirectData)
                End If
            End If

        Loop

        sr.Close()
        sw.Close()

    End Sub
    ''' <summary>
    ''' Handles TDSonSalary blocks the way edfunGeneral_IT handles its blocks. It holds the two
    ''' lines after the start (five before 2011), copies the rest through
    ''' "&lt;/EmployerOrDeductorOrCollectDetl&gt;", then writes the held lines after that line in
    ''' their original order. The scan stops at "    &lt;/ScheduleTDS1&gt;".
    ''' </summary>
    Private Sub edfunGeneral_TDS1(ByVal StartStr As String, ByVal EndStr As String)
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs1)
        Dim sr As New StreamReader(fs)
        Dim DirectData As String
        Dim TANData As String
        Dim EmployerOrDeductorOrCollectoNameData As String
        Dim TotalTaxDeductCrAfifwtr1Data As String
        Dim TotalTaxDeposWithGovtCrAfifwtr1Data As String
        Dim TotalTaxDeductedData As String

        Do While sr.Peek() > -1

            DirectData = sr.ReadLine

            If DirectData = "    </ScheduleTDS1>" Then Exit Do

            ' A start line that also contains the closing tag is a whole one-line element and is
            ' skipped, not copied.
            If (InStr(DirectData, StartStr, CompareMethod.Text) <> 0) And (InStr(DirectData, Trim(EndStr), CompareMethod.Text) = 0) Then

                sw.WriteLine(DirectData)
                DirectData = sr.ReadLine

                TANData = DirectData

                DirectData = sr.ReadLine
                EmployerOrDeductorOrCollectoNameData = DirectData
                If Val(Mid(Glyear, 1, 4)) < 2011 Then
                    DirectData = sr.ReadLine
                    TotalTaxDeductCrAfifwtr1Data = DirectData
                    DirectData = sr.ReadLine
                    TotalTaxDeposWithGovtCrAfifwtr1Data = DirectData
                    DirectData = sr.ReadLine
                    TotalTaxDeductedData = DirectData
                End If

                ' From 2011 only two lines are held, so copying starts at the third line after the
                ' start.
                While InStr(DirectData, "</EmployerOrDeductorOrCollectDetl>", CompareMethod.Text) = 0
                    DirectData = sr.ReadLine
                    sw.WriteLine(DirectData)
                End While
                sw.WriteLine(TANData)
                sw.WriteLine(EmployerOrDeductorOrCollectoNameData)
                If Val(Mid(Glyear, 1, 4)) < 2011 Then
                    sw.WriteLine(TotalTaxDeductCrAfifwtr1Data)
                    sw.WriteLine(TotalTaxDeposWithGovtCrAfifwtr1Data)
                    sw.WriteLine(TotalTaxDeductedData)

                End If

                DirectData = sr.ReadLine
                If InStr(DirectData, EndStr, CompareMethod.Text) Then
                    sw.WriteLine(DirectData)
                End If

            End If

        Loop

        sr.Close()
        sw.Close()

    End Sub
    ''' <summary>
    ''' Copies the BFLA schedule start line and holds the line after it. It then copies lines
    ''' through "&lt;/TotalBFLossSetOff&gt;", dropping five current-year tags and renaming IncCYLA
    ''' to IncBFLA in the rest, and writes the held line after them. If the next line contains
    ''' EndStr the call stops; otherwise the scan looks for another start.
    ''' </summary>
    Private Sub edfunGeneral_BFLA(ByVal StartStr As String, ByVal EndStr As String)

        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs1)
        Dim sr As New StreamReader(fs)
        Dim DirectData As String
        Dim ITRData As String

        While sr.Peek() > -1

            DirectData = sr.ReadLine

            If InStr(DirectData, StartStr, CompareMethod.Text) Then

                sw.WriteLine(DirectData)
                DirectData = sr.ReadLine
                ITRData = DirectData

                While InStr(DirectData, "</TotalBFLossSetOff>", CompareMethod.Text) = 0
                    DirectData = sr.ReadLine

                    ' A line containing any of these five tags falls into an empty branch and is
                    ' not written. The "</TotalBFLossSetOff>" line itself goes through the Else
                    ' and is written.
                    If InStr(DirectData, "<IncOfCurYrUnderThatHead>", CompareMethod.Text) Then

                    ElseIf InStr(DirectData, "<HPlossCurYrSetoff>", CompareMethod.Text) Then

                    ElseIf InStr(DirectData, "<BusLossSetoff>", CompareMethod.Text) Then

                    ElseIf InStr(DirectData, "<OthSrcLossNoRaceHorseSetoff>", CompareMethod.Text) Then

                    ElseIf InStr(DirectData, "<IncOfCurYrAfterSetOff>", CompareMethod.Text) Then

                    Else
                        sw.WriteLine(Replace(DirectData, "IncCYLA", "IncBFLA"))
                    End If
                End While

                sw.WriteLine(ITRData)

                DirectData = sr.ReadLine

                If InStr(DirectData, EndStr, CompareMethod.Text) Then
                    sw.WriteLine(DirectData)
                    GoTo Last1
                End If
            End If

        End While
Last1:
        sr.Close()
        sw.Close()

    End Sub
    ''' <summary>
    ''' Handles TDSonOthThanSal blocks the same way edfunGeneral_TDS1 handles its blocks. It holds
    ''' four lines before 2011 and two from 2011, and writes them after the
    ''' "&lt;/EmployerOrDeductorOrCollectDetl&gt;" line.
    ''' </summary>
    Private Sub edfunGeneral_TDS2(ByVal StartStr As String, ByVal EndStr As String)
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs1)
        Dim sr As New StreamReader(fs)
        Dim DirectData As String
        Dim TANData As String
        Dim EmployerOrDeductorOrCollectoNameData As String
        Dim TotalTaxDeductedData As String
        Dim TotalTaxDeposWithGovtData As String

        Do While sr.Peek() > -1

            DirectData = sr.ReadLine

            If DirectData = "    </ScheduleTDS2>" Then Exit Do

            If (InStr(DirectData, StartStr, CompareMethod.Text) <> 0) And (InStr(DirectData, Trim(EndStr), CompareMethod.Text) = 0) Then

                sw.WriteLine(DirectData)
                DirectData = sr.ReadLine

                TANData = DirectData

                DirectData = sr.ReadLine
                EmployerOrDeductorOrCollectoNameData = DirectData

                If Val(Mid(Glyear, 1, 4)) < 2011 Then
                    DirectData = sr.ReadLine
                    TotalTaxDeductedData = DirectData

                    DirectData = sr.ReadLine
                    TotalTaxDeposWithGovtData = DirectData
                End If
                While InStr(DirectData, "</EmployerOrDeductorOrCollectDetl>", CompareMethod.Text) = 0
                    DirectData = sr.ReadLine
                    sw.WriteLine(DirectData)
                End While
                sw.WriteLine(TANData)
                sw.WriteLine(EmployerOrDeductorOrCollectoNameData)
                If Val(Mid(Glyear, 1, 4)) < 2011 Then
                    sw.WriteLine(TotalTaxDeductedData)

                    sw.WriteLine(TotalTaxDeposWithGovtData)
                End If
                DirectData = sr.ReadLine
                If InStr(DirectData, EndStr, CompareMethod.Text) Then
                    sw.WriteLine(DirectData)
                End If

            End If

        Loop

        sr.Close()
        sw.Close()

    End Sub
    ''' <summary>
    ''' Number the lines after each ShortTermCapGainFor23 start L1, L2 and so on. It writes L1,
    ''' holds L2–L5, writes L6–L7, holds L8–L11, and copies L12 onward through
    ''' "&lt;/DeductSec48&gt;". It then writes L8–L11, the next line, L2–L5, and the closing line if
    ''' that line contains EndStr. These steps are positional, so a missing or extra element shifts
    ''' every later line.
    ''' </summary>
    Private Sub edfunGeneral_ST(ByVal StartStr As String, ByVal EndStr As String)
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs1)
        Dim sr As New StreamReader(fs)
        Dim DirectData As String
        Dim STCGDTLATData As String
        Dim STCGNAData As String
        Dim AmtLyngData As String
        Dim VehRegNoData As String
        Dim SaleCos31stOrgAssetind50CInd50CCostData As String
        Dim SaleCos31stOrgAssetind50CNoIndData As String
        Dim AmtDeemdCGPrevData As String
        Dim AmtDeemdCGPrevfrIncPara51Data As String


        While sr.Peek() > -1

            DirectData = sr.ReadLine
            If InStr(DirectData, StartStr, CompareMethod.Text) Then
                sw.WriteLine(DirectData) 'Passing ShortTermCapGainFor23

                DirectData = sr.ReadLine
                sw.WriteLine(DirectData)

                DirectData = sr.ReadLine
                STCGDTLATData = DirectData

                DirectData = sr.ReadLine
                STCGNAData = DirectData

                DirectData = sr.ReadLine
                AmtLyngData = DirectData

                DirectData = sr.ReadLine
                VehRegNoData = DirectData

                DirectData = sr.ReadLine
                sw.WriteLine(DirectData)

                DirectData = sr.ReadLine
                sw.WriteLine(DirectData)

                DirectData = sr.ReadLine
                SaleCos31stOrgAssetind50CInd50CCostData = DirectData
                DirectData = sr.ReadLine
                SaleCos31stOrgAssetind50CNoIndData = DirectData
                DirectData = sr.ReadLine
                AmtDeemdCGPrevData = DirectData
                DirectData = sr.ReadLine
                AmtDeemdCGPrevfrIncPara51Data = DirectData

                ' The loop starts from L11, already held, so the first line it writes is L12.
                While InStr(DirectData, "</DeductSec48>", CompareMethod.Text) = 0
                    DirectData = sr.ReadLine
                    sw.WriteLine(DirectData)
                End While


                sw.WriteLine(SaleCos31stOrgAssetind50CInd50CCostData)
                sw.WriteLine(SaleCos31stOrgAssetind50CNoIndData)
                sw.WriteLine(AmtDeemdCGPrevData)
                sw.WriteLine(AmtDeemdCGPrevfrIncPara51Data)

                DirectData = sr.ReadLine
                sw.WriteLine(DirectData)
                sw.WriteLine(STCGDTLATData)
                sw.WriteLine(STCGNAData)
                sw.WriteLine(AmtLyngData)
                sw.WriteLine(VehRegNoData)

                DirectData = sr.ReadLine
                If InStr(DirectData, EndStr, CompareMethod.Text) Then
                    sw.WriteLine(DirectData)
                End If
            End If


        End While
        sr.Close()
        sw.Close()
    End Sub
    ''' <summary>
    ''' Number the lines after each LongTermCapGain23 start L1, L2 and so on. It writes L1, holds
    ''' L2–L3, writes L4–L5, holds L6–L8, and copies the next lines with cost tags renamed to their
    ''' Indexed forms up to "&lt;/OtherAssetNoProviso112&gt;". It then writes L6–L8, copies three
    ''' lines, holds three more, and copies again with NoIndex renames up to
    ''' "&lt;/OtherAssetProviso112&gt;". Finally it writes those three held lines, the next line,
    ''' L2–L3, and the closing line if that line contains EndStr.
    ''' </summary>
    Private Sub edfunGeneral_LT(ByVal StartStr As String, ByVal EndStr As String)
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs1)
        Dim sr As New StreamReader(fs)
        Dim DirectData As String
        Dim MatDetData As String
        Dim AfterIndCGData As String
        Dim DeduUs5354B54EC54Data As String
        Dim FvOfCapAssetBYondIndData As String
        Dim VehRegNoData As String
        Dim deduction112ProvData As String
        Dim GrossAfterindData As String
        Dim GrossAfterindProvData As String


        While sr.Peek() > -1

            DirectData = sr.ReadLine
            If InStr(DirectData, StartStr, CompareMethod.Text) Then


                sw.WriteLine(DirectData) 'Passing LongTermCapGain23

                DirectData = sr.ReadLine
                sw.WriteLine(DirectData)

                DirectData = sr.ReadLine
                MatDetData = DirectData

                DirectData = sr.ReadLine
                FvOfCapAssetBYondIndData = DirectData

                DirectData = sr.ReadLine
                sw.WriteLine(DirectData)

                DirectData = sr.ReadLine
                sw.WriteLine(DirectData)

                DirectData = sr.ReadLine
                AfterIndCGData = DirectData

                DirectData = sr.ReadLine
                VehRegNoData = DirectData

                DirectData = sr.ReadLine
                GrossAfterindData = DirectData

                ' The line containing the exit tag is read but not written. A line containing
                ' "</DeductSec48>" is written and ends the loop.
                While InStr(DirectData, "</DeductSec48>", CompareMethod.Text) = 0
                    DirectData = sr.ReadLine
                    If InStr(DirectData, "</OtherAssetNoProviso112>", CompareMethod.Text) Then Exit While
                    ' Replace also renames closing tags: "<AquisitCost>5</AquisitCost>" becomes
                    ' "<AquisitCostIndexed>5</AquisitCostIndexed>".
                    DirectData = Replace(DirectData, "AquisitCost", "AquisitCostIndexed")
                    DirectData = Replace(DirectData, "ImproveCost", "ImproveCostIndexed")
                    sw.WriteLine(DirectData)
                End While


                sw.WriteLine(AfterIndCGData)
                sw.WriteLine(VehRegNoData)
                sw.WriteLine(GrossAfterindData)

                DirectData = sr.ReadLine
                sw.WriteLine(DirectData)

                DirectData = sr.ReadLine
                sw.WriteLine(DirectData)

                DirectData = sr.ReadLine
                sw.WriteLine(DirectData)

                DirectData = sr.ReadLine
                DeduUs5354B54EC54Data = DirectData

                DirectData = sr.ReadLine
                deduction112ProvData = DirectData

                DirectData = sr.ReadLine
                GrossAfterindProvData = DirectData

                ' Same loop as above for the second part, with NoIndex names; the
                ' "</OtherAssetProviso112>" line is read but not written.
                While InStr(DirectData, "</DeductSec48>", CompareMethod.Text) = 0
                    DirectData = sr.ReadLine
                    If InStr(DirectData, "</OtherAssetProviso112>", CompareMethod.Text) Then Exit While
                    DirectData = Replace(DirectData, "AquisitCost", "AquisitCostNoIndex")
                    DirectData = Replace(DirectData, "ImproveCost", "ImproveCostNoIndex")
                    sw.WriteLine(DirectData)
                End While


                sw.WriteLine(DeduUs5354B54EC54Data)
                sw.WriteLine(deduction112ProvData)
                sw.WriteLine(GrossAfterindProvData)

                DirectData = sr.ReadLine
                sw.WriteLine(DirectData)
                sw.WriteLine(MatDetData)
                sw.WriteLine(FvOfCapAssetBYondIndData)

                DirectData = sr.ReadLine
                If InStr(DirectData, EndStr, CompareMethod.Text) Then
                    sw.WriteLine(DirectData) 'Passing LTCGDTLAT END tag from previous data
                End If
            End If


        End While
        sr.Close()
        sw.Close()
    End Sub
    ''' <summary>
    ''' Appends only the first line of ClientPath that contains FindStr, ignoring case, and stops;
    ''' nothing is written if no line has it. The calls use it for wrapper start and closing tags
    ''' that sit between spans.
    ''' </summary>
    Private Sub edfunGeneral_1(ByVal FindStr As String)
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs1)
        Dim sr As New StreamReader(fs)
        Dim DirectData As String

        While sr.Peek() > -1

            DirectData = sr.ReadLine

            If InStr(DirectData, FindStr, CompareMethod.Text) Then

                sw.WriteLine(DirectData)
                Exit While
            End If

        End While

        sr.Close()
        sw.Close()

    End Sub
    ''' <summary>
    ''' Copies every block (Salaries: one for each employer; SplCodeRateTax), each from a line containing StartStr
    ''' but not EndStr through the next line containing EndStr. Empty "&lt;PANofEmployer /&gt;"
    ''' lines are left out. The leading spaces in both markers tie the match to that nesting depth.
    ''' </summary>
    Private Sub edfunGeneral_S(ByVal StartStr As String, ByVal EndStr As String)
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(fs1)
        Dim sr As New StreamReader(fs)
        Dim DirectData As String
        Dim EndValue As Integer

        While sr.Peek() > -1

            DirectData = sr.ReadLine

            ' Outside a block, a line counts as a start only if it has StartStr and lacks the
            ' trimmed EndStr, so a one-line element is not taken as a block start.
            If EndValue <> 1 Then
                If Not ((InStr(DirectData, StartStr, CompareMethod.Text) <> 0) And (InStr(DirectData, Trim(EndStr), CompareMethod.Text) = 0)) Then
                    GoTo Line2
                End If

            End If

            If Trim(DirectData) = "<PANofEmployer />" Then
                GoTo Line3
            Else
                sw.WriteLine(DirectData)
                ' EndValue returns to 0 at the end line, so the scan goes back to looking for a
                ' start. This is why every block is copied, whereas edfunGeneral_2 stops after its
                ' first span.
                If InStr(DirectData, EndStr, CompareMethod.Text) Then
                    EndValue = 0
                Else
                    EndValue = 1
                End If
            End If
Line2:
Line3:

        End While
Line1:
        sr.Close()
        sw.Close()
    End Sub
    ''' <summary>
    ''' If the first NOTES row in ret_taxes for the code has non-blank Notes, appends them through
    ''' "_Dup" as an XML comment after the root closing tag. It queries through con, which LoadData
    ''' still has open.
    ''' </summary>
    Private Sub Remarks()
        Dim rs As New ADODB.Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim cmdNotes As New ADODB.Command
        cmdNotes.ActiveConnection = con
        cmdNotes.CommandText = "select * from ret_taxes where code = ?  and d_type='NOTES'"
        cmdNotes.Parameters.Append(cmdNotes.CreateParameter("code", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 255, Trim(Glcode)))
        rs.Open(cmdNotes, Type.Missing, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            If Trim(rs.Fields("Notes").Value & "") <> "" Then
                fs = New FileStream(ClientPath, FileMode.Open)
                Dim fs1 As New FileStream(ClientPath & "_Dup", FileMode.Append)
                Dim sw As New StreamWriter(fs1)
                Dim sr As New StreamReader(fs)
                Dim DirectData As String

                While sr.Peek() > -1

                    DirectData = sr.ReadLine
                    sw.WriteLine(DirectData)

                End While

                sw.WriteLine("<!-- NOTES ON RETURN")
                ' An XML comment may not contain "--", so the text is replaced twice: the first
                ' pass turns "---" into "- --" and the second into "- - -". The space before "-->"
                ' keeps a trailing "-" in the notes from joining the terminator.
                sw.WriteLine("Notes: " & Replace(Replace(Trim(rs.Fields("Notes").Value & ""), "--", "- -"), "--", "- -") & " -->")
                sr.Close()
                sw.Close()

                Dim FileC As New FileInfo(ClientPath & "_Dup")
                Dim NewFile As FileInfo
                NewFile = FileC.CopyTo(ClientPath, True)

                FileC.Delete()

            End If
        End If
        rs.Close()
        rs = Nothing
    End Sub
End Class
