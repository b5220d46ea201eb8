' Copies one party's records, chosen by the form-level Glcode, from the connection con into tables
' of the form-level DataSet ds: company, representative, management, beneficiary, business,
' balance sheet, profit and loss, and other information. Each method opens its own static ADODB
' recordset, walks it record by record, turns nulls into blanks or zero, and closes it before
' returning. Most sections write one header row with a fixed id, followed by one detail row per
' record that repeats that id. The representative, balance sheet and profit and loss rows carry
' only formno1_Id 67. Only the other-information method touches the form-level OtherInfoT and
' OIRow.
Imports ADODB

Partial Public Class frmxmlform1
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' For each Ret_1 record of Glcode, adds a companydetail row with the holding company's name,
    ''' three address lines and PAN, tagged with the nature code passed in. Val turns Nature into a
    ''' number, so "2" gives 2 and a non-numeric string gives 0. Nothing is added when no record
    ''' matches.
    ''' </summary>
    Private Sub FillMainSch_Field26_Sub(ByVal Nature As String)
        ' Starts at 0 and is set to 1 after the first record, so the companydetails header row is
        ' written only once per call, even when several records match.
        Dim cnt As Short
        Dim rs As ADODB.Recordset
        Dim dsrow As DataRow
        Dim dt As DataTable
        Dim dr As DataRow
        Dim dtSub As DataTable
        rs = New ADODB.Recordset
        ' The quotes are doubled so a code containing an apostrophe stays inside the SQL string
        ' literal, and & "" turns a Nothing Glcode into an empty string before Trim. A static
        ' cursor reports an accurate RecordCount, which the check below relies on.
        rs.Open("select * from Ret_1 where code = '" & Replace(Trim(Glcode & ""), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        dt = New DataTable
        dt = ds.Tables("companydetails")
        dtSub = New DataTable
        dtSub = ds.Tables("companydetail")
        If rs.RecordCount > 0 Then
            Do While rs.EOF = False
                If cnt = 0 Then
                    dr = dt.NewRow
                    ' The header takes the fixed id 96, and every detail row added below repeats
                    ' the same 96 in companydetails_Id. formno1_Id 67 ties the header to the form.
                    dr("companydetails_Id") = Val("96")
                    dr("formno1_Id") = Val("67")
                    dt.Rows.Add(dr)
                End If
                dsrow = dtSub.NewRow
                dsrow("company_nature") = Val(Nature)
                ' Appending "" before Trim turns a DBNull field into an empty string instead of
                ' raising a cast error, so a missing name or address comes out blank.
                dsrow("compname") = Trim(rs.Fields("Hold_Comp_Name").Value & "")
                dsrow("Address1") = Trim(rs.Fields("Hold_Comp_Add1").Value & "")
                dsrow("Address2") = Trim(rs.Fields("Hold_Comp_Add2").Value & "")
                dsrow("Address3") = Trim(rs.Fields("Hold_Comp_Add3").Value & "")
                ' Columns with no source field here get blanks, and State and Pin get 0, so every
                ' column of the row holds a value.
                dsrow("Address4") = ""
                dsrow("Address5") = ""
                dsrow("City") = ""
                dsrow("State") = Val("0")
                dsrow("Pin") = Val("0")
                dsrow("comppan") = Trim(rs.Fields("Hold_Comp_PAN").Value & "")
                dsrow("companydetails_Id") = Val("96")
                dtSub.Rows.Add(dsrow)
                cnt = 1
                rs.MoveNext()
            Loop
        End If
        rs.Close()

    End Sub
    ''' <summary>
    ''' Runs the same query with the same header handling as FillMainSch_Field26_Sub, but each
    ''' matching record adds a companydetail row that sets only company_nature. Name, address and
    ''' PAN are left at their defaults.
    ''' </summary>
    Private Sub FillMainSch_Field26_Other(ByVal Nature As String)
        Dim cnt As Short
        Dim rs As ADODB.Recordset
        Dim dsrow As DataRow
        Dim dt As DataTable
        Dim dr As DataRow
        Dim dtSub As DataTable
        rs = New ADODB.Recordset
        rs.Open("select * from Ret_1 where code = '" & Replace(Trim(Glcode & ""), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        dt = New DataTable
        dt = ds.Tables("companydetails")
        dtSub = New DataTable
        dtSub = ds.Tables("companydetail")
        If rs.RecordCount > 0 Then
            Do While rs.EOF = False
                ' Because cnt is local, it restarts at 0 on every call, so each call to either
                ' Field26 method adds its own companydetails header row.
                If cnt = 0 Then
                    dr = dt.NewRow
                    dr("companydetails_Id") = Val("96")
                    dr("formno1_Id") = Val("67")
                    dt.Rows.Add(dr)
                End If
                dsrow = dtSub.NewRow
                dsrow("company_nature") = Val(Nature)
                dtSub.Rows.Add(dsrow)
                cnt = 1
                rs.MoveNext()
            Loop
        End If
        rs.Close()
    End Sub
    ''' <summary>
    ''' Writes one rep_details row per Ret_1 record of Glcode, holding the representative's
    ''' capacity, two address lines and PAN. There is no header row here; each row is tied directly
    ''' to the form through formno1_Id 67.
    ''' </summary>
    Private Sub FillMainSch_Field28()
        Dim rs As ADODB.Recordset
        Dim dsrow As DataRow
        Dim dt As DataTable
        rs = New ADODB.Recordset
        rs.Open("select * from ret_1 where code = '" & Replace(Trim(Glcode & ""), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        dt = New DataTable
        dt = ds.Tables("rep_details")
        If rs.RecordCount > 0 Then
            Do While rs.EOF = False
                dsrow = dt.NewRow
                dsrow("rep_capacity") = Trim(rs.Fields("Q_Rep_Capa").Value & "")
                dsrow("Address1") = Trim(rs.Fields("Q_Rep_Add1").Value & "")
                dsrow("Address2") = Trim(rs.Fields("Q_Rep_Add2").Value & "")
                ' Only two address fields are read for the representative, so Address3 to Address5
                ' and City are always blank, and State and Pin are always 0.
                dsrow("Address3") = ""
                dsrow("Address4") = ""
                dsrow("Address5") = ""
                dsrow("City") = ""
                dsrow("State") = Val("0")
                dsrow("Pin") = Val("0")
                dsrow("reppan") = Trim(rs.Fields("Q_Rep_PAN").Value & "")
                dsrow("formno1_Id") = Val("67")
                dt.Rows.Add(dsrow)
                rs.MoveNext()
            Loop
        End If
        rs.Close()
    End Sub
    ''' <summary>
    ''' Reads the ret_MD_BE records of type MD for Glcode. Writes a comp_mgmt_details header with id
    ''' 98, then one comp_mgmt_detail row per record with name, three address lines, designation and
    ''' PAN, each repeating id 98.
    ''' </summary>
    Private Sub FillMainSch_MD_29()
        Dim cnt As Short
        Dim rs As ADODB.Recordset
        Dim dsrow As DataRow
        Dim dt As DataTable
        Dim dr As DataRow
        Dim Details As DataTable
        rs = New ADODB.Recordset
        ' The D_Type filter splits ret_MD_BE between this method (MD) and FillMainSch_BE_30 (BE).
        ' Both read the same Name, Add1 to Add3 and PAN fields.
        rs.Open("select * from ret_MD_BE where D_Type='MD' and code = '" & Replace(Trim(Glcode & ""), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        dt = New DataTable
        dt = ds.Tables("comp_mgmt_details")
        Details = New DataTable
        Details = ds.Tables("comp_mgmt_detail")
        If rs.RecordCount > 0 Then
            Do While rs.EOF = False
                If cnt = 0 Then
                    dr = dt.NewRow
                    dr("comp_mgmt_details_Id") = Val("98")
                    dr("formno1_Id") = Val("67")
                    dt.Rows.Add(dr)
                End If
                dsrow = Details.NewRow
                dsrow("Name") = Trim(rs.Fields("Name").Value & "")
                dsrow("Address1") = Trim(rs.Fields("Add1").Value & "")
                dsrow("Address2") = Trim(rs.Fields("Add2").Value & "")
                dsrow("Address3") = Trim(rs.Fields("Add3").Value & "")
                dsrow("Address4") = ""
                dsrow("Address5") = ""
                dsrow("City") = ""
                dsrow("State") = Val("0")
                dsrow("Pin") = Val("0")
                dsrow("designation") = Trim(rs.Fields("Desig").Value & "")
                dsrow("pan") = Trim(rs.Fields("PAN").Value & "")
                dsrow("comp_mgmt_details_Id") = Val("98")
                Details.Rows.Add(dsrow)
                cnt = 1
                rs.MoveNext()
            Loop
        End If
        rs.Close()
    End Sub
    ''' <summary>
    ''' Follows the FillMainSch_MD_29 pattern for BE records, with header id 99. Here Details is the
    ''' header table beneficiary_details and dt is the detail table beneficiary_detail, the reverse
    ''' of the naming used there.
    ''' </summary>
    Private Sub FillMainSch_BE_30()
        Dim rs As ADODB.Recordset
        Dim dr As DataRow
        Dim Details As DataTable
        Dim dt As DataTable
        Dim cnt As Short
        Dim dsrow As DataRow
        rs = New ADODB.Recordset
        rs.Open("select * from ret_MD_BE where D_Type='BE' and code = '" & Replace(Trim(Glcode & ""), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        Details = New DataTable
        Details = ds.Tables("beneficiary_details")
        dt = New DataTable
        dt = ds.Tables("beneficiary_detail")
        If rs.RecordCount > 0 Then
            Do While rs.EOF = False
                If cnt = 0 Then
                    dsrow = Details.NewRow
                    dsrow("beneficiary_details_Id") = Val("99")
                    dsrow("formno1_Id") = Val("67")
                    Details.Rows.Add(dsrow)
                End If
                dr = dt.NewRow
                dr("Name") = Trim(rs.Fields("Name").Value & "")
                dr("Address1") = Trim(rs.Fields("Add1").Value & "")
                dr("Address2") = Trim(rs.Fields("Add2").Value & "")
                dr("Address3") = Trim(rs.Fields("Add3").Value & "")
                dr("Address4") = ""
                dr("Address5") = ""
                dr("City") = ""
                dr("State") = Val("0")
                dr("Pin") = Val("0")
                ' OwnerShip is copied as trimmed text rather than passed through Val, so
                ' share_percent receives the source value unchanged apart from surrounding spaces.
                dr("share_percent") = Trim(rs.Fields("OwnerShip").Value & "")
                dr("pan") = Trim(rs.Fields("PAN").Value & "")
                dr("beneficiary_details_Id") = Val("99")
                dt.Rows.Add(dr)
                cnt = 1
                rs.MoveNext()
            Loop
        End If
        rs.Close()
    End Sub

    ''' <summary>
    ''' Adds a business_details header with id 97. Then, for each Ret_1 record of Glcode, it adds up
    ''' to three business_detail rows from the numbered code and description pairs.
    ''' </summary>
    Private Sub FillMainSch_BussNature_31()
        Dim rs As ADODB.Recordset
        Dim dr As DataRow
        Dim Details As DataTable
        Dim dt As DataTable
        Dim cnt As Short
        Dim dsrow As DataRow
        rs = New ADODB.Recordset
        rs.Open("select * from ret_1 where code = '" & Replace(Trim(Glcode & ""), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        Details = New DataTable
        Details = ds.Tables("business_details")
        dt = New DataTable
        dt = ds.Tables("business_detail")
        If rs.RecordCount > 0 Then
            Do While rs.EOF = False
                If cnt = 0 Then
                    dsrow = Details.NewRow
                    dsrow("business_details_Id") = Val("97")
                    dsrow("formno1_Id") = Val("67")
                    Details.Rows.Add(dsrow)
                End If

                ' Len returns an Integer that VB converts to Boolean, so a non-blank trimmed code
                ' is True and a null or blank code is False. For example, codes "A1", "" and " B2
                ' " give two rows. A description without a code never creates a row.
                If Len(Trim(rs.Fields("Q_Bus_Code1").Value & "")) Then
                    dr = dt.NewRow
                    dr("code") = Trim(rs.Fields("Q_Bus_Code1").Value & "")
                    dr("description") = Trim(rs.Fields("Q_Bus_Desc1").Value & "")
                    dr("remark") = ""
                    dr("business_details_Id") = Val("97")
                    dt.Rows.Add(dr)
                End If
                If Len(Trim(rs.Fields("Q_Bus_Code2").Value & "")) Then
                    dr = dt.NewRow
                    dr("code") = Trim(rs.Fields("Q_Bus_Code2").Value & "")
                    dr("description") = Trim(rs.Fields("Q_Bus_Desc2").Value & "")
                    dr("remark") = ""
                    dr("business_details_Id") = Val("97")
                    dt.Rows.Add(dr)
                End If
                If Len(Trim(rs.Fields("Q_Bus_Code3").Value & "")) Then
                    dr = dt.NewRow
                    dr("code") = Trim(rs.Fields("Q_Bus_Code3").Value & "")
                    dr("description") = Trim(rs.Fields("Q_Bus_Desc3").Value & "")
                    dr("remark") = ""
                    dr("business_details_Id") = Val("97")
                    dt.Rows.Add(dr)
                End If
                cnt = 1
                rs.MoveNext()
            Loop
        End If
        rs.Close()
    End Sub
    ''' <summary>
    ''' Turns each ret_BS record of Glcode into one balance_sheet row and one profit_loss_account
    ''' row by column position, not by name. The column order of both tables must therefore match
    ''' the recordset's field order.
    ''' </summary>
    Private Sub FillMainSch_BSAndPL()
        Dim rs As ADODB.Recordset
        Dim dsrow As DataRow
        Dim dt As DataTable
        Dim i As Integer
        Dim dtPL As DataTable
        Dim drPL As DataRow
        rs = New ADODB.Recordset
        rs.Open("select * from ret_BS where code = '" & Replace(Trim(Glcode & ""), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        dt = New DataTable
        dt = ds.Tables("balance_sheet")
        dtPL = New DataTable
        dtPL = ds.Tables("profit_loss_account")
        If rs.RecordCount > 0 Then
            Do While rs.EOF = False
                dsrow = dt.NewRow
                drPL = dtPL.NewRow
                ' Field 0 is skipped and the last eight fields are never read. With 40 fields, for
                ' example, i runs from 1 to 31: fields 1 to 13 go to balance sheet columns 0 to
                ' 12, column 13 gets 0, fields 14 to 19 go to columns 14 to 19, and fields 20 to
                ' 31 go to profit and loss columns 0 to 11.
                For i = 1 To rs.Fields.Count - 9
                    Select Case i
                        Case 14 'Loan Fund Values
                            ' Column 13 is forced to 0 and field 14 is read one step later, so
                            ' from i = 15 onward each balance sheet column c takes field c rather
                            ' than field c + 1.
                            dsrow(i - 1) = Val("0")
                        Case 1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13
                            ' Appending "" and applying Val maps a null to 0 and keeps only the
                            ' leading number of the text, so every amount arrives as a Double.
                            dsrow(i - 1) = Val(rs.Fields(i).Value & "")
                        Case 15, 16, 17, 18, 19
                            dsrow(i - 1) = Val(rs.Fields(i - 1).Value & "")
                        Case 20
                            dsrow(i - 1) = Val(rs.Fields(i - 1).Value & "")
                            ' At i = 20 this is the one step that writes both tables: field 19
                            ' ends the balance sheet and field 20 fills profit and loss column 0.
                            drPL(i - 20) = Val(rs.Fields(i).Value & "")
                        Case Else
                            ' Every later field i lands in profit and loss column i - 20. With
                            ' fewer than 29 fields, the loop never reaches i = 20, and the profit
                            ' and loss row gets only formno1_Id.
                            drPL(i - 20) = Val(rs.Fields(i).Value & "")

                    End Select

                Next i
                ' formno1_Id is set by name after the positional loop, so it overrides anything a
                ' positional write may have put in that column.
                dsrow("formno1_Id") = Val("67")
                drPL("formno1_Id") = Val("67")

                dt.Rows.Add(dsrow)
                dtPL.Rows.Add(drPL)
                rs.MoveNext()
            Loop
        End If
        rs.Close()
    End Sub
    ''' <summary>
    ''' Builds OIRow from each Ret_TaxAudit record of Glcode, handling each field according to the
    ''' number in the last four characters of its name, then stamps the row with the id passed in
    ''' and formno1_Id 67.
    ''' </summary>
    Private Sub FillMainSch_OtherInfo(ByVal id As Integer)
        Dim rs As ADODB.Recordset
        Dim i As Integer
        rs = New ADODB.Recordset
        rs.Open("select * from Ret_TaxAudit where code = '" & Replace(Trim(Glcode & ""), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' OtherInfoT and OIRow are fields of the form, not locals. OIRow is replaced for each
        ' record, so with several records it ends up holding the last one.
        OtherInfoT = ds.Tables("other_info")
        If rs.RecordCount > 0 Then
            Do While rs.EOF = False
                OIRow = OtherInfoT.NewRow
                Dim sch As Double
                For i = 1 To rs.Fields.Count - 1
                    ' Right takes the last four characters of the field name and Val reads them as
                    ' a number. A name ending in 9620 gives 9620. A name with a non-numeric ending
                    ' gives 0, falls to Case Else, and leaves that column at its default.
                    sch = Val(Microsoft.VisualBasic.Right(rs.Fields(i).Name, 4))
                    Select Case sch
                        ' These four numbers are two-way answers: a value of 1 becomes the
                        ' character '1', and anything else, including null or blank, becomes '2'.
                        Case 9615
                            If Val(Trim(rs.Fields(i).Value & "")) = 1 Then
                                OIRow(i - 1) = "1"c
                            Else
                                OIRow(i - 1) = "2"c
                            End If
                        Case 9620
                            If Val(Trim(rs.Fields(i).Value & "")) = 1 Then
                                OIRow(i - 1) = "1"c
                            Else
                                OIRow(i - 1) = "2"c
                            End If
                        Case 9640
                            If Val(Trim(rs.Fields(i).Value & "")) = 1 Then
                                OIRow(i - 1) = "1"c
                            Else
                                OIRow(i - 1) = "2"c
                            End If
                        Case 9785
                            If Val(Trim(rs.Fields(i).Value & "")) = 1 Then
                                OIRow(i - 1) = "1"c
                            Else
                                OIRow(i - 1) = "2"c
                            End If
                        ' Fields in these ranges are stored as numbers, with null becoming 0.
                        ' Column i - 1 of OIRow receives field i, so the table's columns must line
                        ' up with the recordset's fields after field 0.
                        Case 9500 To 9610, 9625 To 9635, 9645 To 9780, 9790, 9795
                            OIRow(i - 1) = Val(rs.Fields(i).Value & "")
                        Case Else

                    End Select
                Next i
                ' A raw material or finished goods value left at 0 is changed to 2, the same value
                ' the two-way cases write for anything other than 1.
                If OIRow.Item("othinfo_raw_material") = 0 Then
                    OIRow.Item("othinfo_raw_material") = 2
                End If
                If OIRow.Item("othinfo_finished_goods") = 0 Then
                    OIRow.Item("othinfo_finished_goods") = 2
                End If
                ' Val(id) turns the Integer into a Double before it is stored, so an id of 5 is
                ' stored as 5.0.
                OIRow("other_info_Id") = Val(id)
                OIRow("formno1_Id") = Val("67")
                rs.MoveNext()
            Loop
        End If
        rs.Close()
    End Sub
End Class
