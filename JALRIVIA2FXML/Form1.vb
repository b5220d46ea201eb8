' Exports the Form 2F return data for one client code from a local Access database to an XML file,
' then reshapes that file with line-based text passes. Generate reads a drive from Drive.txt and
' the client code from the last line of itax.net on that drive, opens mdatemp.mdb, and fills a
' DataSet built from Form2F.xsd with data from ITS2f and from the ITS2f_1 rows grouped by Type_F.
' Every filler method reads the current row of the one shared reader, so each runs only after a
' successful Read. After WriteXml the passes must run in the coded order: the cleanup pass
' rewrites the file, EditXmlFile starts a side file named the output path plus "_Dup", each
' section copier appends one block to it, the last copier copies the side file back, and edfun1
' renames a tag in a final pass. A timer cycles the window icon through four icon files.
Option Explicit On
Imports System.Data.OleDb
Imports System.IO
Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set by GetDatabasePath to the startup folder plus "Data" with no trailing backslash.
    ''' LoadData appends "\mdatemp.mdb" to it, and CreateForm2FXml cuts those last five characters
    ''' back off to reach the eReturn folder.
    ''' </summary>
    Dim dataPath As String
    Dim MainFlag As Integer
    ''' <summary>
    ''' Input stream shared by the text passes and reassigned by each of them. Each pass closes it
    ''' through its StreamReader, and it must be closed before the next pass reopens the same file
    ''' or copies over it.
    ''' </summary>
    Dim fs As FileStream
    
    ''' <summary>
    ''' Client code taken from the last line of itax.net. It is bound to the Code parameter of every
    ''' query, and an empty value stops generation before the database is opened.
    ''' </summary>
    Dim Glcode As String
    Dim NatureNo As Integer
    ''' <summary>
    ''' Folder that holds itax.net. GetGlDrive always leaves it ending in a backslash.
    ''' </summary>
    Dim GlDrive As String
    ''' <summary>
    ''' Output XML path. Every text pass also uses ClientPath &amp; "_Dup" as its side file.
    ''' </summary>
    Dim ClientPath As String
    ''' <summary>
    ''' The tables, columns and nesting relations come from Form2F.xsd when CreateForm2FXml loads
    ''' it. The filler methods set every *_Id column to 1, because one form is written per run and
    ''' each child row must link to that single parent.
    ''' </summary>
    Dim ds As DataSet = New DataSet("FormPatterns")
    Dim CNN As New OleDb.OleDbConnection
    ''' <summary>
    ''' Reader shared with all FiLL_2F_Part methods. They read whatever row it is positioned on, so
    ''' each must be called only after Read has returned True.
    ''' </summary>
    Dim rReader As OleDbDataReader
    ''' <summary>
    ''' These field initializers load the four icons while the form is constructed, so a missing
    ''' .ico file beside the executable throws before the window appears.
    ''' </summary>
    Dim icon3 As New Icon(Application.StartupPath & "\xml2.ico")
    Dim icon4 As New Icon(Application.StartupPath & "\xml3.ico")
    Dim icon2 As New Icon(Application.StartupPath & "\xml4.ico")
    Dim icon1 As New Icon(Application.StartupPath & "\xml.ico")

    ''' <summary>
    ''' Lets the user pick the output path, suggesting Form2F.xml. Typing in txtXML is blocked, so
    ''' the dialog is the normal way this path gets set.
    ''' </summary>
    Private Sub cmdBrowse2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowse2.Click
        SFD.Filter = "Xml Files(*.xml)|*.xml"
        SFD.DefaultExt = ".Xml"
        SFD.FileName = "Form2F.xml"
        If SFD.ShowDialog() = DialogResult.OK Then
            ClientPath = SFD.FileName
            txtXML.Text = Trim(ClientPath)
        End If
    End Sub

    Private Sub cmdGenerate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGenerate.Click
        ' With a blank path nothing is read or written and focus returns to the box.
        If Trim(txtXML.Text) = "" Then
            MsgBox("Please select the XML File Path", MsgBoxStyle.Information, "XML Generator")
            txtXML.Focus()
            Exit Sub
        Else
            ClientPath = Trim(txtXML.Text)
        End If
        Cursor = Cursors.WaitCursor
        ' The order matters: GetGlCode builds its path from GlDrive, and LoadData needs dataPath.
        GetDatabasePath()
        GetGlDrive()
        GetGlCode()
        ' If itax.net exists but is empty, Glcode keeps its earlier value. On the first run that
        ' value is Nothing, which VB compares as equal to "", so the message branch is taken.
        If Glcode <> "" Then
            ' When a record is found, the application ends inside CreateForm2FXml after its
            ' success message, so control does not come back here.
            LoadData()
        Else
            Cursor = Cursors.Default
            MsgBox("Itax File does not exist on " & GlDrive & " Drive.", MsgBoxStyle.Information, "XML Generator")
        End If
    End Sub

    ''' <summary>
    ''' Example: a startup path of "C:\App" becomes "C:\App\Data". A path that already ends in a
    ''' backslash gets no second one.
    ''' </summary>
    Private Sub GetDatabasePath()
        dataPath = System.Windows.Forms.Application.StartupPath()
        If Microsoft.VisualBasic.Right(dataPath, 1) <> "\" Then dataPath = dataPath & "\"
        dataPath = dataPath & "Data"
    End Sub
    ''' <summary>
    ''' Reads the drive or folder from Drive.txt in the startup folder and falls back to "C:\" when
    ''' that file is absent.
    ''' </summary>
    Private Sub GetGlDrive()
        Dim gldrivepath As String = Application.StartupPath
        Dim fl As FileInfo
        Dim Filestr As FileStream
        Dim sr As StreamReader
        If Microsoft.VisualBasic.Right(gldrivepath, 1) <> "\" Then gldrivepath = gldrivepath & "\"
        gldrivepath = gldrivepath & "Drive.txt"
        fl = New FileInfo(gldrivepath)
        If fl.Exists Then
            Filestr = New FileStream(gldrivepath, FileMode.Open)
            sr = New StreamReader(Filestr)
            ' Each pass overwrites GlDrive, so only the last line of the file counts. An empty
            ' file leaves the value from any earlier run.
            While sr.Peek > -1
                GlDrive = sr.ReadLine
            End While
            sr.Close()
        Else
            GlDrive = "C:\"
        End If
        ' Example: a line "D:" becomes "D:\", so the code can append "itax.net" directly.
        If Microsoft.VisualBasic.Right(GlDrive, 1) <> "\" Then GlDrive = GlDrive & "\"
    End Sub

    ''' <summary>
    ''' The last line of GlDrive &amp; "itax.net" becomes the client code. A missing file sets it to
    ''' empty, which cmdGenerate_Click reports to the user.
    ''' </summary>
    Private Sub GetGlCode()
        Dim filstr As FileStream
        Dim strmr As StreamReader
        Dim gltemp As String = GlDrive & "itax.net"
        Dim fl As FileInfo = New FileInfo(gltemp)
        If fl.Exists Then
            filstr = New FileStream(gltemp, FileMode.Open)
            strmr = New StreamReader(filstr)
            While strmr.Peek > -1
                Glcode = strmr.ReadLine
            End While
            strmr.Close()
        Else
            Glcode = ""
        End If
    End Sub

    ''' <summary>
    ''' Opens the Jet 4.0 database at dataPath &amp; "\mdatemp.mdb", for example
    ''' "C:\App\Data\mdatemp.mdb". The Jet 4.0 OLE DB provider is available only to 32-bit
    ''' processes. The Close below runs only when no ITS2f record exists, because the success path
    ''' ends the application.
    ''' </summary>
    Private Sub LoadData()
        Dim Str As String
        Str = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & dataPath & "\mdatemp.mdb;"
        CNN.ConnectionString = Str
        CNN.Open()
        CreateForm2FXml()

        CNN.Close()
    End Sub
    ''' <summary>
    ''' Builds the whole XML from the ITS2f master row and the ITS2f_1 detail rows for the client
    ''' code, writes it with WriteXml, and then runs the text passes in a fixed order.
    ''' </summary>
    Private Sub CreateForm2FXml()
        Dim RQuery As String
        Dim DBCmd As OleDbCommand
        Dim xDBCmd As OleDbCommand
        Dim Flag As Boolean

        ' Example: a dataPath of "C:\App\Data" loses its last five characters to give "C:\App", so
        ' the schema is read from "C:\App\eReturn\Form2F.xsd".
        ds.ReadXmlSchema(Microsoft.VisualBasic.Left(dataPath, Len(dataPath) - 5) & "\eReturn\Form2F.xsd")
        ' OLE DB binds parameters by position, so the "?" takes the single parameter added below,
        ' and its name is ignored.
        RQuery = "SELECT * FROM ITS2f   WHERE Code=?"
        DBCmd = New OleDbCommand(RQuery, CNN)
        DBCmd.Parameters.AddWithValue("@Code", Trim(Glcode))
        ' A second command with the same Code parameter is reused for every ITS2f_1 query. Only
        ' its CommandText changes between runs.
        xDBCmd = New OleDbCommand
        xDBCmd.Connection = CNN
        xDBCmd.Parameters.AddWithValue("@Code", Trim(Glcode))
        rReader = DBCmd.ExecuteReader()
        Flag = rReader.Read
        ' With no ITS2f row for the code, no XML is written at all.
        If Flag = True Then
            FiLL_2F_Part1()
            FiLL_2F_Part2()
            rReader.Close()
            ' Parts 3 to 7 all read the first TOTAL row. Any further TOTAL rows are ignored.
            xDBCmd.CommandText = "SELECT * FROM ITS2f_1  WHERE Type_F='TOTAL' AND Code=?"
            rReader = xDBCmd.ExecuteReader()
            Flag = rReader.Read
            If Flag = True Then
                FiLL_2F_Part3()
                FiLL_2F_Part4()
                FiLL_2F_Part5()
                FiLL_2F_Part6()
                FiLL_2F_Part7()
            End If
            rReader.Close()
            ' Each ADV row becomes one advancetax entry through the loop in FiLL_2F_Part8.
            xDBCmd.CommandText = "SELECT * FROM ITS2f_1 WHERE trim(Type_F)='ADV' AND Code=?"
            rReader = xDBCmd.ExecuteReader()
            Flag = rReader.Read
            If Flag = True Then
                FiLL_2F_Part8()
            End If
            rReader.Close()
            ' Each SAL row becomes one tdsdetail2 entry under tdsdetails216.
            xDBCmd.CommandText = "SELECT * FROM ITS2f_1 WHERE trim(Type_F)='SAL' AND Code=?"
            rReader = xDBCmd.ExecuteReader()
            Flag = rReader.Read
            If Flag = True Then
                FiLL_2F_Part9()
            End If
            rReader.Close()
            ' Each TDS row becomes one tdsdetail216A entry under tdsdetails216AA.
            xDBCmd.CommandText = "SELECT * FROM ITS2f_1 WHERE trim(Type_F)='TDS' AND Code=?"
            rReader = xDBCmd.ExecuteReader()
            Flag = rReader.Read
            If Flag = True Then
                FiLL_2F_Part10()
            End If
            rReader.Close()
            ' Each SELF row becomes one selfasttax2f entry under the selfasttax2fM parent.
            xDBCmd.CommandText = "SELECT * FROM ITS2f_1 WHERE trim(Type_F)='SELF' AND Code=?"
            rReader = xDBCmd.ExecuteReader()
            Flag = rReader.Read
            If Flag = True Then
                FiLL_2F_Part11()
            End If
            ' Writes every table of the DataSet. The passes that follow work on this file as plain
            ' text lines.
            ds.WriteXml(ClientPath)
            RemoveRows_Xml()
            ' Starts a new side file holding the lines from the top of the output up to the first
            ' line containing employer_add5. The calls below append to it.
            EditXmlFile()

            ' Each call rereads the unchanged output file from the top and appends one block to
            ' the side file, so the final element order follows the order of these calls and not
            ' the order WriteXml produced.
            edfunGeneral2("<bankaccounts>", "</exemptincomes2f>")
            edfunGeneral2("<exemptincome>", "</salaryincome>")
            edfunGeneral2("<incomefromhouse>", "</incomefromhouse>")
            ' Appends only the first line that contains "houseincome" anywhere in it.
            edfunGeneral("houseincome")
            edfunGeneral2("<incomefromothersrc2f>", "</incomefromothersrc2f>")
            edfunGeneral2("<incomeothersrc>", "</grosstotalincome>")
            ' edfunGeneral3 writes an empty start/end pair when the section is missing, for
            ' example when Part 7 added no deduction rows.
            edfunGeneral3("<viadeductions>", "</viadeductions>")
            edfunGeneral2("<totaldeductonsvia>", "</totaltaxpayable>")
            edfunGeneral3("<tdsdetails216>", "</tdsdetails216>")
            edfunGeneral3("<tdsdetails216AA>", "</tdsdetails216AA>")

            ' Matches case-insensitively anywhere in a line, so the first line of the file
            ' containing "tds" in any element name is the one appended.
            edfunGeneral("tds")
            edfunGeneral3("<advancetax2f>", "</advancetax2f>")
            edfunGeneral2("<totaladvtaxpaid>", "</taxandinterestpayable>")
            edfunGeneral3("<selfasttax2fM>", "</selfasttax2fM>")
            edfunGeneral2("<totalselfasttax>", "</refund>")
            edfunGeneral2("<cashflowstatement>", "</totalincome>")
            edfunGeneral2("<outgoingduringtheyear>", "</outgoingduringtheyear>")
            edfunGeneral("netbalance")
            ' This last block copy also copies the side file over ClientPath and deletes the side
            ' file, so edfun1 works on the reassembled file.
            edfunGeneral2("</cashflowstatement>", "</formpatterns>")
            edfun1()
            Cursor = Cursors.Default
            ' The End statement after this message stops the application at once. The reader
            ' cleanup after the If is therefore reached only when no record was found.
            MsgBox("XMl File has been created at " & ClientPath, MsgBoxStyle.Information, "XML Generator")
            End
        Else
            Cursor = Cursors.Default
            MsgBox("Record does not exist", MsgBoxStyle.Information, "XML Generator")
        End If
        rReader.Close()
        rReader = Nothing
    End Sub
    ''' <summary>
    ''' Adds one selfasttax2fM parent, then one selfasttax2f child per SELF row. The post-tested
    ''' loop handles the row already read by the caller first, then advances until Read returns
    ''' False.
    ''' </summary>
    Private Function FiLL_2F_Part11()
        Dim R1 As DataRow
        Dim Dt As New DataTable
        Dt = ds.Tables("selfasttax2fM")
        R1 = Dt.NewRow
        R1("selfasttax2fM_Id") = Val("1")
        R1("formno2f_Id") = Val("1")
        Dt.Rows.Add(R1)

        Dim Dt1 As DataTable
        Dim R2 As DataRow
        Do
            Dt1 = ds.Tables("selfasttax2f")
            R2 = Dt1.NewRow
            R2("selfasttax2fM_Id") = Val("1")
            R2("bankbranchname") = Trim(rReader("Add1") & "")
            R2("bsrcode") = Trim(rReader("Add2") & "")
            ' The date is set only when the field is non-blank, so a blank or null deposit date
            ' leaves the column unset.
            If Trim(rReader("Fig_307") & "") <> "" Then
                R2("depositdate") = JalriviaDate(rReader("Fig_307"))
            End If
            R2("challanseqno") = Val(rReader("Fig_312") & "")
            R2("selfasttaxamt") = Val(rReader("Fig_313") & "")
            Dt1.Rows.Add(R2)
        Loop While rReader.Read()

    End Function

    ''' <summary>
    ''' Adds one tdsdetails216AA parent and one tdsdetail216A child per TDS row. The area, AO type,
    ''' range and AO number fields are always written as zero.
    ''' </summary>
    Private Function FiLL_2F_Part10()
        Dim R1 As DataRow
        Dim Dt As New DataTable
        Dt = ds.Tables("tdsdetails216AA")
        R1 = Dt.NewRow
        R1("tdsdetails216AA_Id") = Val("1")
        R1("formno2f_Id") = Val("1")
        Dt.Rows.Add(R1)

        Dim Dt1 As DataTable
        Dim R2 As DataRow

        Do
            Dt1 = ds.Tables("tdsdetail216A")
            R2 = Dt1.NewRow
            R2("tdsdetails216AA_Id") = Val("1")
            R2("employername") = Trim(rReader("Add1") & "")
            ' The trimmed address parts are joined directly, with no separator between them.
            R2("employeraddress") = Trim(rReader("Add2") & "") + Trim(rReader("Add3") & "")
            R2("tds_area_cd") = "0"
            R2("tds_ao_typ") = "0"
            R2("tds_range_cd") = Val("0")
            R2("tds_ao_no") = Val("0")
            R2("circlepplrname") = Trim(rReader("Fig_307") & "")
            R2("tan") = Trim(rReader("Fig_312") & "")
            R2("nature_of_payment") = Trim(rReader("Fig_313") & "")
            R2("sectioncode") = Trim(rReader("Fig_321") & "")
            If Trim(rReader("Fig_322") & "") <> "" Then
                R2("tdsdate") = JalriviaDate(rReader("Fig_322"))
            End If
            R2("amountpaid") = Val(rReader("Fig_331") & "")
            R2("ded_rate") = Val(rReader("Fig_330") & "")
            R2("incomeded") = Val(rReader("Fig_2001") & "")

            Dt1.Rows.Add(R2)
        Loop While rReader.Read()
    End Function
    ''' <summary>
    ''' Adds one tdsdetails216 parent and one tdsdetail2 child per SAL row. The Fig_* columns here
    ''' carry salary totals instead of the meanings they have in other parts.
    ''' </summary>
    Private Function FiLL_2F_Part9()
        Dim R1 As DataRow
        Dim Dt As New DataTable
        Dt = ds.Tables("tdsdetails216")
        R1 = Dt.NewRow
        R1("tdsdetails216_Id") = Val("1")
        R1("formno2f_Id") = Val("1")
        Dt.Rows.Add(R1)

        Dim Dt1 As DataTable
        Dim R2 As DataRow

        Do
            Dt1 = ds.Tables("tdsdetail2")
            R2 = Dt1.NewRow
            R2("tdsdetails216_Id") = Val("1")
            R2("employername") = Trim(rReader("Add1") & "")
            R2("employeraddress") = Trim(rReader("Add2") & "") + Trim(rReader("Add3") & "") + Trim(rReader("Add4") & "")
            R2("tds_area_cd") = "0"
            R2("tds_ao_typ") = "0"
            R2("tds_range_cd") = Val("0")
            R2("tds_ao_no") = Val("0")
            R2("circlepplrname") = Trim(rReader("Fig_307") & "")
            R2("tan") = Trim(rReader("Fig_312") & "")
            R2("tds_sal_income") = Val(rReader("Fig_313") & "")
            R2("tot_gross_inc") = Val(rReader("Fig_321") & "")
            R2("deducvia") = Val(rReader("Fig_322") & "")
            R2("totalincome") = Val(rReader("Fig_331") & "")
            R2("taxpayble") = Val(rReader("Fig_330") & "")
            R2("tds") = Val(rReader("Fig_2001") & "")
            R2("Tax_paid_by_employer") = Val(rReader("Fig_399") & "")
            R2("Tax_payable_refund") = Val(rReader("Fig_3001") & "")

            Dt1.Rows.Add(R2)
        Loop While rReader.Read()
    End Function

    ''' <summary>
    ''' Adds one advancetax2f parent and one advancetax child per ADV row. Every child gets tax type
    ''' "A".
    ''' </summary>
    Private Function FiLL_2F_Part8()
        Dim R1 As DataRow
        Dim Dt As New DataTable
        Dt = ds.Tables("advancetax2f")
        R1 = Dt.NewRow
        R1("advancetax2f_Id") = Val("1")
        R1("formno2f_Id") = Val("1")
        Dt.Rows.Add(R1)

        Dim Dt1 As DataTable
        Dim R2 As DataRow

        Do
            Dt1 = ds.Tables("advancetax")
            R2 = Dt1.NewRow
            If Trim(rReader("Fig_307") & "") <> "" Then
                R2("advtaxdate") = JalriviaDate(rReader("Fig_307"))
            End If
            R2("advtax") = Val(rReader("Fig_313") & "")
            R2("bsrcode") = Trim(rReader("Add2") & "")
            R2("challanseqno") = Val(rReader("Fig_312") & "")
            R2("taxtype") = "A"
            R2("advancetax2f_Id") = Val("1")
            Dt1.Rows.Add(R2)
        Loop While rReader.Read()
    End Function
    ''' <summary>
    ''' Adds the viadeductions parent, then one deductions-vi-a row for each of the twelve figure
    ''' columns below that is nonzero. Val of an empty or null field gives 0, so such fields add no
    ''' row.
    ''' </summary>
    Private Function FiLL_2F_Part7()
        Dim R1 As DataRow
        Dim Dt As New DataTable
        Dt = ds.Tables("viadeductions")
        R1 = Dt.NewRow
        R1("viadeductions_Id") = Val("1")
        R1("formno2f_Id") = Val("1")
        Dt.Rows.Add(R1)

        Dim Dt1 As DataTable
        Dim R2 As DataRow

        If Val(rReader("fig_262") & "") <> 0 Then
            Dt1 = ds.Tables("deductions-vi-a")
            R2 = Dt1.NewRow
            ' The code written is the figure number itself. For example, Fig_262 = 5000 gives
            ' viacode 262 with amount 5000.
            R2("viacode") = 262
            R2("viacodeamount") = Val(rReader("Fig_262") & "")
            R2("viadeductions_Id") = Val("1")
            Dt1.Rows.Add(R2)
        End If

        If Val(rReader("fig_235") & "") <> 0 Then
            Dt1 = ds.Tables("deductions-vi-a")
            R2 = Dt1.NewRow
            R2("viacode") = 235
            R2("viacodeamount") = Val(rReader("fig_235") & "")
            R2("viadeductions_Id") = Val("1")
            Dt1.Rows.Add(R2)
        End If

        If Val(rReader("fig_236") & "") <> 0 Then
            Dt1 = ds.Tables("deductions-vi-a")
            R2 = Dt1.NewRow
            R2("viacode") = 236
            R2("viacodeamount") = Val(rReader("fig_236") & "")
            R2("viadeductions_Id") = Val("1")
            Dt1.Rows.Add(R2)
        End If

        If Val(rReader("fig_237") & "") <> 0 Then
            Dt1 = ds.Tables("deductions-vi-a")
            R2 = Dt1.NewRow
            R2("viacode") = 237
            R2("viacodeamount") = Val(rReader("fig_237") & "")
            R2("viadeductions_Id") = Val("1")
            Dt1.Rows.Add(R2)
        End If
        If Val(rReader("fig_240") & "") <> 0 Then
            Dt1 = ds.Tables("deductions-vi-a")
            R2 = Dt1.NewRow
            R2("viacode") = 240
            R2("viacodeamount") = Val(rReader("fig_240") & "")
            R2("viadeductions_Id") = Val("1")
            Dt1.Rows.Add(R2)
        End If

        If Val(rReader("fig_239") & "") <> 0 Then
            Dt1 = ds.Tables("deductions-vi-a")
            R2 = Dt1.NewRow
            R2("viacode") = 239
            R2("viacodeamount") = Val(rReader("fig_239") & "")
            R2("viadeductions_Id") = Val("1")
            Dt1.Rows.Add(R2)
        End If

        If Val(rReader("fig_242") & "") <> 0 Then
            Dt1 = ds.Tables("deductions-vi-a")
            R2 = Dt1.NewRow
            R2("viacode") = 242
            R2("viacodeamount") = Val(rReader("fig_242") & "")
            R2("viadeductions_Id") = Val("1")
            Dt1.Rows.Add(R2)
        End If

        If Val(rReader("fig_243") & "") <> 0 Then
            Dt1 = ds.Tables("deductions-vi-a")
            R2 = Dt1.NewRow
            R2("viacode") = 243
            R2("viacodeamount") = Val(rReader("fig_243") & "")
            R2("viadeductions_Id") = Val("1")
            Dt1.Rows.Add(R2)
        End If

        If Val(rReader("fig_248") & "") <> 0 Then
            Dt1 = ds.Tables("deductions-vi-a")
            R2 = Dt1.NewRow
            R2("viacode") = 248
            R2("viacodeamount") = Val(rReader("fig_248") & "")
            R2("viadeductions_Id") = Val("1")
            Dt1.Rows.Add(R2)
        End If

        If Val(rReader("fig_275") & "") <> 0 Then
            Dt1 = ds.Tables("deductions-vi-a")
            R2 = Dt1.NewRow
            R2("viacode") = 275
            R2("viacodeamount") = Val(rReader("fig_275") & "")
            R2("viadeductions_Id") = Val("1")
            Dt1.Rows.Add(R2)
        End If
        If Val(rReader("fig_282") & "") <> 0 Then
            Dt1 = ds.Tables("deductions-vi-a")
            R2 = Dt1.NewRow
            R2("viacode") = 282
            R2("viacodeamount") = Val(rReader("fig_282") & "")
            R2("viadeductions_Id") = Val("1")
            Dt1.Rows.Add(R2)
        End If
        If Val(rReader("fig_283") & "") <> 0 Then
            Dt1 = ds.Tables("deductions-vi-a")
            R2 = Dt1.NewRow
            R2("viacode") = 283
            R2("viacodeamount") = Val(rReader("fig_283") & "")
            R2("viadeductions_Id") = Val("1")
            Dt1.Rows.Add(R2)
        End If

    End Function
    ''' <summary>
    ''' Writes cash-flow figures into one cashflowstatement row and one outgoingduringtheyear child
    ''' row.
    ''' </summary>
    Private Function FiLL_2F_Part6()
        Dim R1 As DataRow
        Dim Dt As New DataTable
        Dt = ds.Tables("cashflowstatement")
        R1 = Dt.NewRow
        R1("cashflowstatement_Id") = Val("1")
        R1("formno2f_Id") = Val("1")
        R1("cashbalance") = Val(rReader("Fig_5001") & "")
        R1("bankbalance") = Val(rReader("Fig_5002") & "")
        R1("Incomereceived") = Val(rReader("Fig_5003") & "")
        R1("otherreceipts") = Val(rReader("Fig_5004") & "")
        R1("totalincome") = Val(rReader("Fig_5010") & "")
        R1("netbalance") = Val(rReader("Fig_5030") & "")
        ' The parent's total and otheroutgoings are fixed at zero. The real values from Fig_5023
        ' and Fig_5022 go into the child row below.
        R1("total") = 0
        R1("otheroutgoings") = 0
        Dt.Rows.Add(R1)

        Dim Dt1 As DataTable
        Dim R2 As DataRow

        Dt1 = ds.Tables("outgoingduringtheyear")
        R2 = Dt1.NewRow
        R2("cashflowstatement_Id") = Val("1")
        R2("expclaimed") = Val(rReader("Fig_5020") & "")
        R2("otherinvest") = Val(rReader("Fig_5021") & "")
        R2("total") = Val(rReader("Fig_5023") & "")
        R2("otheroutgoings") = Val(rReader("Fig_5022") & "")
        Dt1.Rows.Add(R2)
    End Function
    ''' <summary>
    ''' Adds one row of gross, expense and net amounts for interest, dividends and other sources,
    ''' plus their combined total from Fig_706.
    ''' </summary>
    Private Function FiLL_2F_Part5()
        Dim R1 As DataRow
        Dim Dt As New DataTable
        Dt = ds.Tables("incomefromothersrc2f")
        R1 = Dt.NewRow
        R1("formno2f_Id") = Val("1")
        R1("interestgross") = Val(rReader("Fig_3001") & "")
        R1("interestexpenses") = Val(rReader("Fig_3051") & "")
        R1("interestnet") = Val(rReader("Fig_3101") & "")
        R1("devidendtgross") = Val(rReader("Fig_3002") & "")
        R1("devidendexpenses") = Val(rReader("Fig_3052") & "")
        R1("devidendnet") = Val(rReader("Fig_3102") & "")
        R1("othersgross") = Val(rReader("Fig_3003") & "")
        R1("othersexpenses") = Val(rReader("Fig_3053") & "")
        R1("otherstnet") = Val(rReader("Fig_3103") & "")
        R1("totalofall") = Val(rReader("Fig_706") & "")
        Dt.Rows.Add(R1)

    End Function
    ''' <summary>
    ''' Adds a house-property row only when the total in Fig_399 is nonzero. Otherwise the
    ''' incomefromhouse block is absent and the matching section copy appends nothing.
    ''' </summary>
    Private Function FiLL_2F_Part4()
        If Val(rReader("Fig_399") & "") <> 0 Then
            Dim R1 As DataRow
            Dim Dt As New DataTable
            Dt = ds.Tables("incomefromhouse")
            R1 = Dt.NewRow
            R1("formno2f_Id") = Val("1")
            R1("prop_address1") = Trim(rReader("Add1") & "")
            R1("prop_address2") = Trim(rReader("Add2") & "")
            R1("prop_address3") = ""
            R1("letoutduringyear") = Val(rReader("LetOut") & "")
            R1("annualvaluewithouttax") = Val(rReader("Fig_307") & "")
            R1("taxespaidtoLA") = Val(rReader("Fig_312") & "")
            R1("anualvalue") = Val(rReader("Fig_313") & "")
            R1("annualvalue30") = Val(rReader("Fig_321") & "")
            R1("interestpaid") = Val(rReader("Fig_322") & "")
            R1("rentofearlieryears") = Val(rReader("Fig_331") & "")
            R1("incomeforcurryear") = Val(rReader("Fig_330") & "")
            R1("lossfromhouse") = Val(rReader("Fig_2001") & "")
            R1("totalhouseincome") = Val(rReader("Fig_399") & "")
            Dt.Rows.Add(R1)
        End If
    End Function
    ''' <summary>
    ''' Adds one row of exempt interest, dividend, long-term capital gains, other income and their
    ''' total.
    ''' </summary>
    Private Function FiLL_2F_Part3()
        Dim R1 As DataRow
        Dim Dt As New DataTable
        Dt = ds.Tables("exemptincomes2f")
        R1 = Dt.NewRow
        R1("formno2f_Id") = Val("1")
        R1("interest") = Val(rReader("Fig_5501") & "")
        R1("dividend") = Val(rReader("Fig_5502") & "")
        R1("lngcapitalgains") = Val(rReader("Fig_5503") & "")
        R1("others") = Val(rReader("Fig_5504") & "")
        R1("total") = Val(rReader("Fig_5520") & "")
        Dt.Rows.Add(R1)
    End Function
    ''' <summary>
    ''' Adds the bankaccounts parent and a single bankaccount child, both taken from the ITS2f
    ''' master row.
    ''' </summary>
    Private Function FiLL_2F_Part2()
        Dim R1 As DataRow
        Dim Dt As New DataTable
        Dt = ds.Tables("bankaccounts")
        R1 = Dt.NewRow
        R1("bankaccounts_Id") = Val("1")
        R1("formno2f_Id") = Val("1")
        Dt.Rows.Add(R1)

        Dt = ds.Tables("bankaccount")
        R1 = Dt.NewRow
        R1("bankaccounts_Id") = Val("1")

        ' bank_code is split by position. For example, "1234567" gives bank code "123" and branch
        ' code "4567".
        R1("bankcode") = Mid(rReader("bank_code") & "", 1, 3)
        R1("branchcode") = Mid(rReader("bank_code") & "", 4)
        R1("accountnumber") = rReader("bank_no")
        ' A Bank_type of "1" maps to "10". Any other value, including blank, maps to "11".
        R1("accounttype") = IIf(Trim(rReader("Bank_type") & "") = "1", "10", "11")
        ' A Bank_ECS of 1 gives "Y". Anything else gives "N".
        R1("ecsflag") = IIf(Val(rReader("Bank_ECS") & "") = 1, "Y", "N")
        R1("micrcode") = Trim(rReader("Bank_MICR") & "")
        R1("branchaddress") = Trim(rReader("Bank_Add1") & "") + Trim(rReader("Bank_Add2") & "")
        R1("bankname") = Trim(rReader("Bank") & "")
        Dt.Rows.Add(R1)

    End Function
    ''' <summary>
    ''' Adds the root Formpatterns row and the single formno2f row. The formno2f row takes personal
    ''' details, assessing-office codes, return type and the summary figures from the ITS2f master
    ''' row.
    ''' </summary>
    Private Function FiLL_2F_Part1()
        Dim R1 As DataRow
        Dim Dt As New DataTable
        Dt = ds.Tables("Formpatterns")
        R1 = Dt.NewRow
        R1("formpatterns_Id") = Val("1")
        Dt.Rows.Add(R1)

        Dt = ds.Tables("formno2f")
        R1 = Dt.NewRow
        R1("formno2f_Id") = Val("1")
        R1("formpatterns_Id") = Val("1")
        R1("formname") = "2F"
        R1("name") = Trim(rReader("Name") & "")
        R1("pan") = Trim(rReader("PAN") & "")
        ' A "0" is always prefixed, so a stored status "1" becomes "01" and a blank status becomes
        ' "0".
        R1("Status") = "0" & Trim(rReader("Status") & "")
        If Trim(rReader("DOB") & "") <> "" Then
            R1("dob") = JalriviaDate(rReader("DOB") & "")
        End If
        R1("residenceAddress") = Trim(rReader("Add1") & "") + Trim(rReader("Add2") & "") + Trim(rReader("Add3") & "")
        R1("residencePin") = Trim("0")
        R1("residenceno") = Val(rReader("Tel_R") & "")
        R1("officeTelno") = Val(rReader("Tel_o") & "")
        ' C_Add equal to 1 gives "1". Every other value gives "2".
        R1("ifaddresschange") = IIf(Val(rReader("C_Add") & "") = 1, "1"c, "2"c)
        R1("emailid") = Trim(rReader("email") & "")
        R1("area_cd") = Trim(rReader("TXT1") & "")
        R1("ao_typ") = Trim(rReader("TXT2") & "")
        R1("range_cd") = Val(rReader("TXT3") & "")
        R1("ao_no") = Val(rReader("TXT4") & "")
        R1("oarea_cd") = Trim(rReader("TXT5") & "")
        R1("oao_typ") = Trim(rReader("TXT6") & "")
        R1("orange_cd") = Val(rReader("TXT7") & "")
        R1("oao_no") = Val(rReader("TXT8") & "")
        ' 1 marks an original return, and 2 marks a revised one, which also gets the receipt
        ' number and date. Any other value leaves returntype2f unset.
        If Val(rReader("Ori_Rev") & "") = 1 Then
            R1("returntype2f") = "1"c
        ElseIf Val(rReader("Ori_Rev") & "") = 2 Then
            R1("returntype2f") = "2"c
            R1("receiptno") = Trim(rReader("rev_rect") & "")
            R1("receiptdate") = Trim(rReader("rev_date") & "")
        End If
        ' The assessment year is fixed and does not come from the record.
        R1("assessmentyear") = "2006"
        R1("emptype") = IIf(Val(rReader("Gov_Emp") & "") = 1, "1"c, "2"c)
        R1("employername") = Trim(rReader("Emp") & "")
        R1("employer_add1") = Trim(rReader("Emp_Add1") & "")
        R1("employer_add2") = Trim(rReader("Emp_Add2") & "")
        R1("employer_add3") = ""
        R1("employer_add4") = ""
        R1("employer_add5") = ""
        R1("Exemptincome") = Val(rReader("Fig_17") & "")
        R1("NoOfDependents") = Val(rReader("Fig_18") & "")
        R1("outgoingduringyear1") = Val(rReader("Fig_19") & "")
        R1("cashbalanceinbank") = Val(rReader("Fig_20") & "")
        R1("salaryincome") = Val(rReader("Fig_21") & "")
        R1("houseincome") = Val(rReader("Fig_22") & "")
        R1("incomeothersrc") = Val(rReader("Fig_23") & "")
        R1("incomeotherperson") = Val(rReader("Fig_24") & "")
        R1("grosstotalincome") = Val(rReader("Fig_25") & "")
        R1("totaldeductonsvia") = Val(rReader("Fig_26") & "")
        R1("nettotalincome") = Val(rReader("Fig_27") & "")
        R1("taxpayable") = Val(rReader("Fig_28") & "")
        R1("surcharge") = Val(rReader("Fig_29") & "")
        R1("educationcess") = Val(rReader("Fig_30") & "")
        R1("totaltaxpayable") = Val(rReader("Fig_31") & "")
        R1("tds") = Val(rReader("Fig_32") & "")
        R1("totaladvtaxpaid") = Val(rReader("Fig_33") & "")
        R1("baltaxpayable") = Val(rReader("Fig_34") & "")
        R1("intpay234a") = Val(rReader("Fig_35") & "")
        R1("intpay234b") = Val(rReader("Fig_36") & "")
        R1("intpay234c") = Val(rReader("Fig_37") & "")
        R1("totalintpayable") = Val(rReader("Fig_38") & "")
        ' Fig_38 fills both the total interest and the tax-and-interest payable fields.
        R1("taxandinterestpayable") = Val(rReader("Fig_38") & "")
        R1("totalselfasttax") = Val(rReader("Fig_39") & "")
        R1("balancetaxintpayble") = Val(rReader("Fig_40") & "")
        R1("refund") = Val(rReader("Fig_41") & "")
        Dt.Rows.Add(R1)
        Return Nothing
    End Function
    ''' <summary>
    ''' Ends the application immediately without writing anything.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        End
    End Sub

    ''' <summary>
    ''' Rewrites the written XML line by line through the side file. It drops the Form2F wrapper
    ''' lines, turns the XML declaration into a comment, and cuts the time part from date values.
    ''' </summary>
    Private Sub RemoveRows_Xml()
        Dim filestr As New FileStream(ClientPath, FileMode.Open)
        Dim fl2 As New FileInfo(ClientPath & "_Dup")
        Dim str As String
        Dim filestr2 As FileStream
        ' FileMode.CreateNew throws if the file already exists, so any side file left from a
        ' failed run is removed first.
        If fl2.Exists = True Then fl2.Delete()
        filestr2 = New FileStream(ClientPath & "_Dup", FileMode.CreateNew)
        Dim sw2 As New StreamWriter(filestr2)
        Dim strmr2 As New StreamReader(filestr)
        While strmr2.Peek > -1
            str = strmr2.ReadLine
            ' Only an exact, unindented match of the wrapper open tag with that namespace, or of
            ' its close tag, is dropped.
            If Not (str = "<Form2F xmlns=""http://tempuri.org/Form2F.xsd"">" Or str = "</Form2F>") Then
                ' Example: "<?xml version="1.0"?>" becomes "<!--xml schema version="1.0.0"-->".
                ' The Replace calls are case-sensitive, so only lowercase "xml" is changed.
                If InStr(str, "xml version", CompareMethod.Text) <> 0 Then
                    str = Replace(str, "<?", "<!--")
                    str = Replace(str, "?>", "-->")
                    str = Replace(str, "1.0", "1.0.0")
                    str = Replace(str, "xml", "xml schema")
                End If

                ' Example: "<dob>1947-08-15T00:00:00+05:30</dob>" keeps everything before "T00:"
                ' and from the next "<" onward, giving "<dob>1947-08-15</dob>". Only the first
                ' match in a line is cut.
                If InStr(str, "T00:00:00", CompareMethod.Text) <> 0 Then
                    Dim a, b As Integer
                    a = InStr(str, "T00:", CompareMethod.Text)
                    b = InStr(a, str, "<", CompareMethod.Text)
                    str = Mid(str, 1, a - 1) & Mid(str, b)
                End If
                sw2.WriteLine(str)

            End If
        End While
        strmr2.Close()
        sw2.Close()
        ' Copies the cleaned side file over the output, then removes it.
        Dim fl3 As FileInfo = fl2.CopyTo(ClientPath, True)
        fl2.Delete()
    End Sub

    ''' <summary>
    ''' Creates a fresh side file and copies the output's opening lines into it, up to and including
    ''' the first line containing employer_add5. The side file stays on disk for the section copiers
    ''' to append to.
    ''' </summary>
    Private Sub EditXmlFile()
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim fl2 As New FileInfo(ClientPath & "_Dup")
        Dim str As String
        Dim filestr2 As FileStream
        Dim sw As StreamWriter
        Dim strmr As StreamReader
        Dim b As Boolean

        b = fl2.Exists
        If b = True Then
            fl2.Delete()
        End If
        filestr2 = New FileStream(ClientPath & "_Dup", FileMode.CreateNew)
        sw = New StreamWriter(filestr2)
        strmr = New StreamReader(fs)

        Do While strmr.Peek > -1
            str = strmr.ReadLine
            If InStr(str, "employer_add5", CompareMethod.Text) <> 0 Then
                sw.WriteLine(str)
                Exit Do
            Else
                sw.WriteLine(str)
            End If
        Loop
        strmr.Close()
        sw.Close()
    End Sub

    ''' <summary>
    ''' Copies the whole reassembled file into a new side file and renames selfasttax2fM to
    ''' selfasttax2f. It then copies the result back and deletes the side file.
    ''' </summary>
    Private Sub edfun1()
        Dim a As Integer
        Dim str As String
        fs = New FileStream(ClientPath, FileMode.Open)
        ' The previous step deleted the side file, and FileMode.Append creates it again when it is
        ' missing.
        Dim filestr2 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(filestr2)
        Dim strmr As New StreamReader(fs)
        Do While strmr.Peek > -1
            str = strmr.ReadLine
            ' The InStr test ignores case, but Replace is case-sensitive, so only the exact
            ' spelling "selfasttax2fM" is renamed.
            If InStr(str, "selfasttax2fM", CompareMethod.Text) <> 0 Then
                str = Replace(str, "selfasttax2fM", "selfasttax2f")
            End If
            sw.WriteLine(str)

        Loop
        strmr.Close()
        sw.Close()

        Dim fl2 As New FileInfo(ClientPath & "_Dup")
        Dim fl3 As FileInfo = fl2.CopyTo(ClientPath, True)
        fl2.Delete()
    End Sub
    ''' <summary>
    ''' Appends to the side file the lines from the first one containing SearchStr1 through the
    ''' first later one containing SearchStr2, matched case-insensitively. If the end never appears,
    ''' copying runs to the end of the file.
    ''' </summary>
    Private Sub edfunGeneral3(ByVal SearchStr1 As String, ByVal SearchStr2 As String)
        Dim a As Integer
        Dim str As String
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim filestr2 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(filestr2)
        Dim strmr As New StreamReader(fs)
        Dim n As Integer
        n = 1
        Do While strmr.Peek > -1
            str = strmr.ReadLine
            ' a stays 0 while skipping lines before the start match. Once a is 1, every line is
            ' copied until the end match.
            If a = 1 Then

            ElseIf InStr(str, SearchStr1, CompareMethod.Text) = 0 Then
                GoTo 100
            End If
            sw.WriteLine(str)
            If InStr(str, SearchStr2, CompareMethod.Text) <> 0 Then
                GoTo 200
            End If
            a = 1
            n = 2
100:
        Loop
200:
        ' n is still 1 when the start string never appeared. It is also 1 when the start line
        ' already contained the end string, because the jump out comes before n is set. Either
        ' way, an indented empty start/end pair is appended after whatever was copied.
        If n = 1 Then
            sw.WriteLine("      " & SearchStr1)
            sw.WriteLine("      " & SearchStr2)
        End If

        strmr.Close()
        sw.Close()
    End Sub
    ''' <summary>
    ''' Same block copy as edfunGeneral3 but with no placeholder, so a missing start string appends
    ''' nothing. Only the final call copies the side file back over ClientPath.
    ''' </summary>
    Private Sub edfunGeneral2(ByVal SearchStr1 As String, ByVal SearchStr2 As String)
        Dim a As Integer
        Dim str As String
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim filestr2 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(filestr2)
        Dim strmr As New StreamReader(fs)
        Do While strmr.Peek > -1
            str = strmr.ReadLine
            If a = 1 Then

            ElseIf InStr(str, SearchStr1, CompareMethod.Text) = 0 Then
                GoTo 100
            End If
            sw.WriteLine(str)

            If InStr(str, SearchStr2, CompareMethod.Text) <> 0 Then
                GoTo 200
            End If

            a = 1
100:
        Loop
200:
        strmr.Close()
        sw.Close()

        If SearchStr1 = "</cashflowstatement>" And SearchStr2 = "</formpatterns>" Then
            Dim fl2 As New FileInfo(ClientPath & "_Dup")
            Dim fl3 As FileInfo = fl2.CopyTo(ClientPath, True)
            fl2.Delete()
        End If

    End Sub

    ''' <summary>
    ''' Appends just the first line that contains SearchStr anywhere, matched case-insensitively. If
    ''' no line matches, nothing is appended.
    ''' </summary>
    Private Sub edfunGeneral(ByVal SearchStr As String)
        Dim a As Integer
        Dim str As String
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim filestr2 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As New StreamWriter(filestr2)
        Dim strmr As New StreamReader(fs)
        Do While strmr.Peek > -1
            str = strmr.ReadLine
            If InStr(str, SearchStr, CompareMethod.Text) <> 0 Then
                sw.WriteLine(str)
                Exit Do
            End If

        Loop
        strmr.Close()
        sw.Close()

    End Sub

    ''' <summary>
    ''' Turns a dd/mm/yy or dd/mm/yyyy string into yyyy-mm-dd by character position: day at 1-2,
    ''' month at 4-5, year from 7 on. A two-digit year of "00" maps to 2000, one above 30 maps to
    ''' 19xx, and 1 to 30 map to 20xx. For example, "15/08/47" gives "1947-08-15", "01/04/05" gives
    ''' "2005-04-01", and "01/04/2005" gives "2005-04-01". An empty string returns Nothing.
    ''' </summary>
    Private Function JalriviaDate(ByVal TempDate As String) As String
        Dim TYear As Object
        If TempDate = "" Then
            Exit Function
        End If
        ' Only a part of exactly two characters from position 7 onward is treated as a short year.
        ' A two-character part that is neither "00" nor 1 to 99, such as "ab", leaves TYear empty,
        ' so the result starts with a hyphen.
        If Len(Mid(TempDate, 7)) = 2 Then
            If Trim(Mid(TempDate, 7)) = "00" Then
                TYear = "2000"
            ElseIf Val(Mid(TempDate, 7)) > 30 Then
                TYear = "19" & Mid(TempDate, 7)
            ElseIf Val(Mid(TempDate, 7)) > 0 And Val(Mid(TempDate, 7)) <= 30 Then
                TYear = "20" & Mid(TempDate, 7)
            End If
        Else
            TYear = Mid(TempDate, 7)
        End If
        JalriviaDate = TYear & "-" & Mid(TempDate, 4, 2) & "-" & Mid(TempDate, 1, 2)
    End Function

    ''' <summary>
    ''' Tag starts empty, so the first tick shows icon1. The icons then repeat in the order icon1,
    ''' icon2, icon3, icon4.
    ''' </summary>
    Private Sub tmr_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmr.Tick
        If Tag = "1" Then
            Icon = icon2
            Tag = "2"
        ElseIf Tag = "2" Then
            Icon = icon3
            Tag = "3"
        ElseIf Tag = "3" Then
            Icon = icon4
            Tag = "4"
        Else
            Icon = icon1
            Tag = "1"
        End If
    End Sub

    ''' <summary>
    ''' Discards every typed character in the path box, so the path normally comes from the Save
    ''' dialog.
    ''' </summary>
    Private Sub txtXML_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtXML.KeyPress
        e.Handled = True
    End Sub

End Class
