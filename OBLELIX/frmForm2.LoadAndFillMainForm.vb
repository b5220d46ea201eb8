Imports ADODB
Imports System.IO
Partial Public Class frmForm2
    Inherits System.Windows.Forms.Form

#Region " Private Data Member "
    Private dataPath As String
    Private GlDrive As String
    'Datatable Form No.2
    Private Form2T As DataTable
    'Datatable Form No.P
    Private FormP As DataTable
    Private FormPR As DataRow
#End Region

    Private Sub GetDatabasePath()
        Dim strPath As String = Application.StartupPath
        ' StartupPath may or may not end with a backslash, so one is added only when absent.
        If Strings.Right(strPath, 1) <> "\" Then
            strPath += "\"
        End If
        dataPath = strPath + "Data"
    End Sub

    Private Sub GetGlDrive()
        Dim existsFlag As Boolean = True
        Dim fInfo As FileInfo
        Dim strPath As String = Application.StartupPath
        If Strings.Right(strPath, 1) <> "\" Then
            strPath += "\"
        End If
        strPath += "Drive.txt"
        fInfo = New FileInfo(strPath)
        If fInfo.Exists = existsFlag Then
            Dim fsRead As FileStream = New FileStream(strPath, FileMode.Open)
            Dim sReader As StreamReader = New StreamReader(fsRead)
            ' Only the last line read is kept. Earlier lines are overwritten.
            While sReader.Peek() > -1
                GlDrive = sReader.ReadLine()
            End While
            sReader.Close()
        Else
            GlDrive = "C:\"
        End If
        ' This guarantees a trailing backslash so GetGlCode can append a file name directly.
        If Strings.Right(GlDrive, 1) <> "\" Then
            GlDrive += "\"
        End If
    End Sub

    Private Sub GetGlCode()
        Dim existsFlag As Boolean = True
        Dim fInfo As FileInfo
        ' This depends on GetGlDrive having already set GlDrive.
        Dim strPath As String = GlDrive + "itax.net"
        fInfo = New FileInfo(strPath)
        If fInfo.Exists = existsFlag Then
            Dim fsRead As FileStream = New FileStream(strPath, FileMode.Open)
            Dim sReader As StreamReader = New StreamReader(fsRead)
            While sReader.Peek() > -1
                Glcode = sReader.ReadLine()
            End While
            sReader.Close()
        Else
            ' A missing file leaves an empty code rather than Nothing.
            Glcode = ""
        End If
    End Sub

    Private Sub LoadData()
        Dim strCon As String = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" + dataPath + "\JALRIVIATempN.mdb;"
        con = New ADODB.Connection
        con.ConnectionString = strCon
        ' Empty arguments keep the ConnectionString set above. The -1 leaves the open options
        ' unspecified.
        con.Open("", "", "", -1)
        ' The XML is built while the connection is open, and the connection is closed only
        ' afterwards.
        CreateForm2Xml()
        con.Close()
    End Sub

    Private Sub CreateForm2Xml()
        ds = New DataSet("FormPatterns")
        ' Dropping the last 5 characters removes "\Data" from dataPath, so GetDatabasePath must
        ' run first: the schema is read from "<StartupPath>\eReturn\Form2.xsd".
        ds.ReadXmlSchema(Strings.Left(dataPath, Len(dataPath) - 5) + "\eReturn\Form2.xsd")
        FormP = ds.Tables("formpatterns")
        Form2T = ds.Tables("formno2")
        FillMainForm()
    End Sub

    ''' <summary>
    ''' Does nothing unless ret_1 has a row for Glcode. It then builds the form pattern row and the
    ''' main form row, and fills every schedule in the order the text passes expect.
    ''' </summary>
    Private Sub FillMainForm()
        Dim rstMaster As New ADODB.Recordset
        Dim cmd As New Command
        cmd.ActiveConnection = con
        cmd.CommandText = "select * from ret_1 where code = ?"
        cmd.Parameters.Append(cmd.CreateParameter("code", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 255, Trim(Glcode & "")))
        rstMaster.Open(cmd, , 3, 3)
        If rstMaster.RecordCount > 0 Then
            MainFlag = 1

            'Forms
            FormPR = FormP.NewRow
            FormPR("formpatterns_Id") = Val("1")
            FormP.Rows.Add(FormPR)

            'Main form: the fields up to outgoingduringyear1 form the head of the file (EditXmlFile).
            Form2TR = Form2T.NewRow
            Form2TR("formname") = "2"
            Form2TR("name") = Trim(rstMaster.Fields("Ass_name").Value & "")
            Form2TR("pan") = Trim(rstMaster.Fields("PAN").Value & "")
            If Trim(rstMaster.Fields("DOB").Value & "") <> "" Then
                Form2TR("dob") = JalriviaDate(rstMaster.Fields("DOB").Value & "")
            End If
            Form2TR("address1") = Trim(rstMaster.Fields("Add1").Value & "")
            Form2TR("address2") = Trim(rstMaster.Fields("Add2").Value & "")
            Form2TR("address3") = Trim(rstMaster.Fields("Add3").Value & "")
            Form2TR("address4") = Trim(rstMaster.Fields("Add4").Value & "")
            Form2TR("address5") = Trim(rstMaster.Fields("Add5").Value & "")
            Form2TR("city") = ""
            Form2TR("state") = Val("0")
            Form2TR("pin") = Val("0")
            If Val(rstMaster.Fields("C_Add").Value & "") = 1 Then
                Form2TR("AddrChanged") = "1"c
            Else
                Form2TR("AddrChanged") = "2"c
            End If
            Form2TR("Telno") = CStr(Val(rstMaster.Fields("Tel_STD").Value & "")) + CStr(Val(rstMaster.Fields("Tel_NO").Value & ""))
            Form2TR("emailid") = Trim(rstMaster.Fields("eMail").Value & "")
            If Trim(rstMaster.Fields("OLD_Ward").Value & "") <> "" Then
                Form2TR("oldpplrname") = Trim(rstMaster.Fields("OLD_Ward").Value & "")
            End If
            Form2TR("curpplrname") = Trim(rstMaster.Fields("WARD").Value & "")
            ' A status of "1" is written as "01".
            Form2TR("status") = "0" & Trim(rstMaster.Fields("Status").Value & "")
            Form2TR("assessmentyear") = "2006"
            Select Case Val(rstMaster.Fields("R_Sec").Value & "")
                Case 139
                    Form2TR("returnofincomecode") = "11"
                Case 142
                    Form2TR("returnofincomecode") = "12"
                Case 148
                    Form2TR("returnofincomecode") = "13"
                Case Else
                    Form2TR("returnofincomecode") = "11"
            End Select
            Form2TR("returnofFBTcode") = Trim(rstMaster.Fields("R_SecFBT").Value & "")
            If Val(rstMaster.Fields("Ori_Rev").Value & "") = 1 Then
                Form2TR("returntype") = "1"c
            Else
                Form2TR("returntype") = "2"c
                Form2TR("receiptno") = Val(rstMaster.Fields("Rev_Rect").Value & "")
                If Trim(rstMaster.Fields("Rev_Date").Value & "") <> "" Then
                    Form2TR("receiptdate") = JalriviaDate(rstMaster.Fields("Rev_Date").Value & "")
                End If
            End If

            Dim rstAO As New ADODB.Recordset
            ' Txt1 to Txt4 hold the current assessing officer codes and Txt5 to Txt8 the old ones.
            cmd.CommandText = "select * from Ret_eRET where C_TYPE='GEN' and code = ?"
            rstAO.Open(cmd, , 3, 3)
            If rstAO.RecordCount > 0 Then
                Form2TR("area_cd") = Trim(rstAO.Fields("Txt1").Value & "")
                Form2TR("ao_typ") = Trim(rstAO.Fields("Txt2").Value & "")
                Form2TR("range_cd") = Val(rstAO.Fields("Txt3").Value & "")
                Form2TR("ao_no") = Val(rstAO.Fields("Txt4").Value & "")
                Form2TR("oarea_cd") = Trim(rstAO.Fields("Txt5").Value & "")
                Form2TR("oao_typ") = Trim(rstAO.Fields("Txt6").Value & "")
                Form2TR("orange_cd") = Val(rstAO.Fields("Txt7").Value & "")
                Form2TR("oao_no") = Val(rstAO.Fields("Txt8").Value & "")
            End If
            rstAO.Close()
            ' No ret_1 field holds it; it is written as 0 and closes the head of the file.
            Form2TR("outgoingduringyear1") = Val("0")

            Form2TR("formno2_Id") = Val("67")
            Form2TR("formpatterns_Id") = Val("1")
            FillMainSch_PartB()
            FillMainSch_PartC()
            Form2T.Rows.Add(Form2TR)

            FillMainSch_BSAndPL()
            FillMainSch_OtherInfo(85)
            ' The tax audit row is built by FillMainSch_OtherInfo but joins other_info only here.
            If Not OIRow Is Nothing Then OtherInfoT.Rows.Add(OIRow)
            FillOtherInfo_Field14()

            FillSchedule1()
            FillSchedule2()
            FillSchedule3()
            FillSchedule4()
            FillSchedule5()
            FillSchedule6()
            FillSchedule7()
            FillSchedule8()
            FillSchedule9()
            FillSchedule10()
            FillSchedule11()
            FillSchedule12()
            FillSchedule13()
            FillSchedule14()
            FillSchedule15()
            FillSchedule16()
            FillSchedule17()
            FillSchedule18()
            FillSchedule19()
            FillSchedule20()
            FillSchedule21()
            FillSchedule22()
            FillSchedule23()
            FillSchedule24()
            FillSchedule25()
        End If
        ' Closed whether or not a master record was found.
        rstMaster.Close()
    End Sub
End Class
