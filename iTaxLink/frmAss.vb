Option Explicit On
Public Class frmAss
    ''' <summary>
    ''' Doubles each single quote so the value can sit inside a quoted SQL literal. For example,
    ''' O'Neil becomes O''Neil.
    ''' </summary>
    Private Function SqlText(ByVal Value As String) As String
        Return Replace(Value, "'", "''")
    End Function

    Private Sub GetCompanyName()
        Dim TbIter As New ravitable
        ' Val turns Glcompany into a number, so text that is not numeric compares as 0.
        TbIter.OpenTable("SELECT comp_name FROM assessee where company=" & Val(Glcompany), CnnComp)
        If TbIter.Rows.Count > 0 Then
            ' The label is rewritten for each row, so when several rows match, the last row's name
            ' is the one shown.
            For K As Integer = 0 To TbIter.Rows.Count - 1
                lblAss.Text = TbIter.Value(K, "comp_name") & "" & "-" & Glstatus
            Next
        End If
        TbIter = Nothing
    End Sub

    Private Sub SetGrid()
        ' Column 0 gets width 0, which hides the ID from view. SelectCompany and SaveData still
        ' read it from that column.
        Dim Grd As New VallavexGrid(Grid, 2, 1, True, True, True)
        Grd.SetText("Company ID", 0, , 0)
        Grd.SetText("Company Name", 1, , Grid.Width - 20)
    End Sub
    Private Sub FillGrid()
        SetGrid()
        Dim TbIter As New ravitable
        TbIter.OpenTable("SELECT C_ID,C_Name from U_Company", CnnSQL)
        If TbIter.Rows.Count > 0 Then
            ' The grid is sized to the number of rows the query returned. When no rows come back,
            ' the grid keeps only the layout from SetGrid.
            Dim Grd As New ravigrid(Grid, TbIter.Rows.Count)
            For K As Integer = 0 To TbIter.Rows.Count - 1
                Grd.SetText(Trim(TbIter.Value(K, "C_ID") & ""), 0, K, -1)
                Grd.SetText(Trim(TbIter.Value(K, "C_Name") & ""), 1, K, -1)
            Next
        End If
        TbIter = Nothing
    End Sub
    Private Sub SelectCompany()
        Dim TbIter As New ravitable
        Dim Grd As New VallavexGrid(Grid)
        Dim iAssNo As Double
        ' Reads the stored link for this company and SpInc. The link is an AMLNK row in
        ' misc_items, and its name1 holds the ID of the linked entry.
        TbIter.OpenTable("Select name1 from misc_items where Type='AMLNK' and name2='" & SqlText(Trim(Glcompany)) & "' and Am3=" & Val(SpInc), CnnComp)
        If TbIter.Rows.Count > 0 Then
            iAssNo = Val(TbIter.Value(0, "name1") & "")
            For i As Integer = 0 To Grd.Rows
                ' The comparison is numeric, so "007" matches "7". Only the first matching row is
                ' selected.
                If Val(iAssNo) = Val(Grd.GetText(0, i)) Then
                    Grid.Rows(i).Selected = True
                    Exit For
                End If
            Next
        End If
        TbIter = Nothing
    End Sub

    ''' <summary>
    ''' SelectCompany depends on the grid rows, so FillGrid has to run before it.
    ''' </summary>
    Private Sub frmAss_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        GetCompanyName()
        FillGrid()
        SelectCompany()
    End Sub
    ''' <summary>
    ''' With no table name stored, there is nothing to drop. Any error from the drop is swallowed,
    ''' and Temp_Account is cleared only after a successful drop.
    ''' </summary>
    Public Sub Drop_TempAccount()
        Try
            If Temp_Account = "" Then Exit Sub
            ExecuteSQL("Drop Table " & Temp_Account, CnnSQL)
            Temp_Account = ""
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Each path drops the temporary table and then ends the program with End. The one exception is
    ''' a BAL run where flg_Cap is false, which returns to the open form.
    ''' </summary>
    Private Sub CmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdCancel.Click
        Dim strQuery As String = ""
        Dim tempCode As String = ""
        If CheckLinking() = False Then
            Call Drop_TempAccount()
            End
        ElseIf Glrep = "TAXA" Then
            strQuery = "Select name1 from misc_items where Type='AMLNK' and name2='" & SqlText(Trim(Glcompany)) & "' and Am3=" & Val(SpInc)
            tempCode = GetAM_GLCode(strQuery)
            If tempCode <> "" Then
                strQuery = "Select iTaxNo,iTaxValue from U_a3cd where iTaxNo<>0 and code='" & SqlText(Trim(tempCode)) & "'"
                GenerateXML("JALRIVIA_iTAX", "A3CD", strQuery, GlDrive & "TAXA" & Glcode & ".xml")
                StoreDataFromXML(GlDrive & "TAXA" & Glcode & ".xml", "JALRIVIA_iTAX", "A3CD", "TA")
            End If
            Call Drop_TempAccount()
            End
        ElseIf Glrep = "BAL" Then
            If CheckLinking() = True Then
                strQuery = "Select name1 from misc_items where Type='AMLNK' and name2='" & SqlText(Trim(Glcompany)) & "' and Am3=" & Val(SpInc)
                tempCode = GetAM_GLCode(strQuery)
                If tempCode <> "" Then
                    ' Process_PL runs before the export and UNDO_PL runs after it. When flg_Cap is
                    ' false, the method exits between these two calls, so UNDO_PL is not reached
                    ' on that path.
                    Call Process_PL(tempCode)
                    If flg_Cap = False Then
                        MsgBox("Please first Generate Balance Sheet", MsgBoxStyle.Information, GLMDATitle & " :-Information")
                        Exit Sub
                    End If
                    ' Balance-sheet export takes only Assets and Liabilities link rows, while the
                    ' PL branch takes Expenditure and Income.
                    strQuery = "Select distinct slno from U_AMLink where (A_Type='Assets' or A_Type='Liabilities') and code='" & SqlText(Trim(tempCode)) & "'"
                    GenerateXML_TABLE("JALRIVIA_iTAX", "A3CD", strQuery, GlDrive & "BAL" & Glcode & ".xml", tempCode)
                    StoreDataFromXML(GlDrive & "BAL" & Glcode & ".xml", "DocumentElement", "iTAxLink", "BAL")
                    Call UNDO_PL(tempCode)
                Else
                    MsgBox("No Data to Import.", MsgBoxStyle.Information, GLMDATitle & ":- Information")
                End If
                Call Drop_TempAccount()
                End
            End If
        ElseIf Glrep = "PL" Then
            If CheckLinking() = True Then
                strQuery = "Select name1 from misc_items where Type='AMLNK' and name2='" & SqlText(Trim(Glcompany)) & "' and Am3=" & Val(SpInc)
                tempCode = GetAM_GLCode(strQuery)
                If tempCode <> "" Then
                    strQuery = "Select distinct slno from U_AMLink where (A_Type='Expenditure' or A_Type='Income') and code='" & SqlText(Trim(tempCode)) & "'"
                    GenerateXML_TABLE("JALRIVIA_iTAX", "A3CD", strQuery, GlDrive & "PL" & Glcode & ".xml", tempCode)
                    StoreDataFromXML(GlDrive & "PL" & Glcode & ".xml", "DocumentElement", "iTAxLink", "PL")
                    ' PL also exports fixed-asset rows of type 'I' with a nonzero depreciation
                    ' rate to a separate IT file, which is then loaded by StoreDataFromXML_IT.
                    strQuery = "Select f_name,f_opbal,f_pur1,f_pur2,f_sales,F_Dep,f_clbal,f_deprate,descrptn,f_sales1,f_sales2,f_dep1,f_dep2,f_add1,f_add2,f_block from U_fassets_IT where code='" & SqlText(Trim(tempCode)) & "' and t_type = 'I' and f_deprate <> 0"
                    GenerateXML("JALRIVIA_iTAX", "IT_iTAX", strQuery, GlDrive & "IT" & Glcode & ".xml")
                    StoreDataFromXML_IT(GlDrive & "IT" & Glcode & ".xml", "JALRIVIA_iTAX", "IT_iTAX")
                Else
                    MsgBox("No Data to Import.", MsgBoxStyle.Information, GLMDATitle & ":- Information")
                End If
                Call Drop_TempAccount()
                End
            End If
        Else
            ' For any other report value, the table is dropped and the program ends without
            ' exporting.
            Call Drop_TempAccount()
            End
        End If
    End Sub

    Private Sub CmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdSave.Click
        SaveData(sender, e)
    End Sub
    Private Sub SaveData(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim Grd As New VallavexGrid(Grid)
        ' A current row with a non-empty name is required before anything is written.
        If Trim(Grd.GetText(1, Grd.RowIndex)) <> "" And Grd.RowIndex >= 0 Then
            ' Deleting before inserting keeps a single AMLNK row per company and SpInc. The start
            ' of the delete statement comes from GLDelS.
            ExecuteSQL(GLDelS & " from misc_items where Am3=" & Val(SpInc) & " and name2='" & SqlText(Trim(Glcompany)) & "' and Type='AMLNK'", CnnComp)
            ExecuteSQL("INSERT into misc_items(type,name1,name2,Am3) values('AMLNK','" & SqlText(Trim(Grd.GetText(0, Grd.RowIndex))) & "','" & SqlText(Glcompany) & "'," & Val(SpInc) & ")", CnnComp)
            ' Once the link is saved, the Cancel path runs, which carries out the export for Glrep
            ' and ends the program.
            CmdCancel_Click(sender, e)
        End If
    End Sub

    ''' <summary>
    ''' A double-click saves the selected row, exactly as the Save button does.
    ''' </summary>
    Private Sub Grid_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Grid.DoubleClick
        SaveData(sender, e)
    End Sub

    Private Sub Panel2_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Panel2.Paint

    End Sub
End Class
