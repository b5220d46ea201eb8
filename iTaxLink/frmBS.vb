''' <summary>
''' Builds a vertical Balance Sheet or Profit and Loss grid for one account code and links its
''' account rows to tax-audit schedule lines. Load resolves the code, temporarily adds the year's
''' income-minus-expenditure result to the transfer account, fills the grid from the M_Vertical_Form
''' layout through FillGrid, Fill_Child and the ADD_in_Grid overloads, then restores that account
''' and loads tax lines and stored links. Links are "id#type#line" strings in lstLink: cmdLink adds
''' them, CmdSave stores them in misc_items, GetBSDetails reloads them and colours rows, and cmdXML
''' exports them. Total rows sum only rows already in the grid, so layout order matters.
''' </summary>
Public Class frmBS
    ''' <summary>
    ''' Copied from the form's Tag on load. "BAL" selects the Balance Sheet layout and "PL" the
    ''' Profit and Loss layout, and the other handlers read the same Tag to pick schedule and link
    ''' type names.
    ''' </summary>
    Dim MyType As String
    ''' <summary>
    ''' Indentation base, a dot count of a parent key, kept between calls of the third ADD_in_Grid
    ''' overload. It is set when a row carries a schedule number, so later rows without one indent
    ''' relative to that row.
    ''' </summary>
    Private LastSpace As Integer = 0
    ''' <summary>
    ''' Schedule rows filled by VallavexSchedule.Fill_Schedule during load. The second ADD_in_Grid
    ''' overload searches them by key and type to find a schedule number.
    ''' </summary>
    Private rSch As New VallavexTable
    Private rChange As Boolean = False
    ''' <summary>
    ''' Extra AND condition appended by SUM and by the account queries in Fill_Child and FillGrid.
    ''' It stays empty until load sets it after the opening income and expenditure sums, so those
    ''' sums run without it.
    ''' </summary>
    Private FormingQry As String = ""
    ''' <summary>
    ''' Account code resolved from the AMLNK mapping in misc_items; every Temp_Account query filters
    ''' on it.
    ''' </summary>
    Private AMCode As String
    Private Sub frmBS_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim CrYearBal, CrYearNBal, ACrYearBal As Double
        Dim rSchedule As VallavexSchedule
        Dim PLQry, PYBal, APYBal As Double
        Dim Rtemp As VallavexTable
        Dim sFilter As String

        sFilter = "Select name1 from misc_items where Type='AMLNK' and name2='" & Trim(Glcompany) & "' and Am3=" & Val(SpInc)
        AMCode = GetAM_GLCode(sFilter)
        ' Without a mapping row for this company and SpInc nothing can be shown, so load stops
        ' before the grids, the colour legend or the form type are set.
        If AMCode = "" Then Exit Sub
        ' PeachPuff is the same colour cmdLink and GetBSDetails use to mark linked grid rows, so
        ' this label works as the legend.
        Me.lblColor.BackColor = Color.PeachPuff
        MyType = Me.Tag

        Dim CrYearTransfer As String
        Dim PLTransferLnk As Double

        Rtemp = New VallavexTable
        CrYearBal = 0
        CrYearNBal = 0
        ACrYearBal = 0
        APYBal = 0
        PLTransferLnk = 0
        CrYearTransfer = ""
        PLQry = 0
        PYBal = 0

        ' Current-year result: leaf (A_group=0), unmerged balances of type Income minus those of
        ' type Expenditure. For example, income 500 and expenditure 300 give ACrYearBal 200.
        CrYearBal = SUM("SELECT sum(A_Bal) As rSum FROM " & Temp_Account & " WHERE rtrim(code)='" & Trim(AMCode) & "' AND A_Merge<>1 AND T_Type='ACCOUNT' AND A_group=0 AND A_Type='Income' ")
        CrYearNBal = SUM("SELECT sum(A_Bal) As rSum  FROM " & Temp_Account & " WHERE rtrim(code)='" & Trim(AMCode) & "' AND A_Merge<>1 AND T_Type='ACCOUNT' AND A_group=0 AND A_Type='Expenditure' ")
        ACrYearBal = CrYearBal - CrYearNBal

        '**** Fetch Previous Year ( S_Ai+S_Bi-S_Aj+S_Bj )
        CrYearBal = SUM("SELECT sum(A_pBal) As rSum  FROM " & Temp_Account & " WHERE rtrim(code)='" & Trim(AMCode) & "' AND A_Merge<>1 AND T_Type='ACCOUNT' AND A_group=0 AND A_Type='Income' ")
        CrYearNBal = SUM("SELECT sum(A_pBal) As rSum  FROM " & Temp_Account & " WHERE rtrim(code)='" & Trim(AMCode) & "' AND A_Merge<>1 AND T_Type='ACCOUNT' AND A_group=0 AND A_Type='Expenditure' ")

        ' The same split on the previous-year column A_pBal gives the prior year's result.
        APYBal = CrYearBal - CrYearNBal

        '**** FETCH PROFIT BALANCE FROM P&L account.
        Rtemp.OpenTable("SELECT * FROM u_misc WHERE Code='" & Trim(AMCode) & "' AND T_Type='TRANSFER'", CnnSQL)
        ' The TRANSFER row in u_misc names the account that receives the result: M_Id is its A_ID
        ' and M_F1 its A_Type. Without that row, PLQry and PYBal stay 0 and no balance is changed
        ' in this block.
        If Rtemp.Rows.Count > 0 Then
            PLTransferLnk = Rtemp.Rows(0).Item("M_Id")
            CrYearTransfer = Rtemp.Rows(0).Item("M_F1")
            Rtemp.OpenTable("SELECT A_Bal,A_pBal FROM " & Temp_Account & " WHERE Code='" & Trim(AMCode) & "' AND A_Type='" & Trim(CrYearTransfer) & "' AND A_ID = " & PLTransferLnk & "  ", CnnSQL)
            If Rtemp.Rows.Count > 0 Then
                ' These are the transfer account's original balances. The update below adds the
                ' year's result to them so the grid shows the combined figure, and the update
                ' after the grid is built writes these originals back. For example, a balance
                ' brought forward of 100 and a result of 200 give 300 while the grid is filled.
                PLQry = Val(Rtemp.Rows(0).Item("A_Bal") & "")
                PYBal = Val(Rtemp.Rows(0).Item("A_pBal") & "")
            End If

            '****  Update Balance AccounT
            ExecuteSQL("UPDATE " & Temp_Account & " SET  A_Bal =" & PLQry + ACrYearBal & " , A_pBal =" & PYBal + APYBal & " WHERE Code='" & Trim(AMCode) & "' AND A_Type='" & Trim(CrYearTransfer) & "' AND A_ID = " & PLTransferLnk & " ", CnnSQL)
        End If

        If MyType = "BAL" Then
            Dim dAsset, PdAsset As Double
            dAsset = 0
            PdAsset = 0
            Rtemp.OpenTable("SELECT sum(A_Bal) As aBal, sum(A_pBal) As aPBal FROM " & Temp_Account & " WHERE rtrim(Code)='" & Trim(AMCode) & "' AND A_Type='Assets' AND A_key LIKE (SELECT A_Key+'%' FROM " & Temp_Account & " WHERE A_Id=1 AND A_Type='Assets' AND rtrim(Code)='" & Trim(AMCode) & "')  ", CnnSQL)
            If Rtemp.Rows.Count > 0 Then
                dAsset = Val(Rtemp.Rows(0).Item("aBal") & "")
                PdAsset = Val(Rtemp.Rows(0).Item("apBal") & "")
            End If

            Rtemp.OpenTable("SELECT sum(f_net) As fNet , sum(f_pNet) As fpNet FROM U_ComAssets WHERE code='" & Trim(AMCode) & "'", CnnSQL)
        End If

        rSchedule = New VallavexSchedule
        FormingQry = ""
        If MyType = "BAL" Then
            ' For the Balance Sheet, the fixed-asset head (A_Id 1 of type Assets) stays selectable
            ' even when merged, because FillGrid builds the Gross/Dep/Net block from it.
            FormingQry = " AND (A_Merge=0 or A_Merge IS NULL or (A_Id=1 AND A_Type='Assets'))"
        Else
            FormingQry = " AND (A_Merge=0 or A_Merge IS NULL)"
        End If
        ' rSch must be filled before FillGrid, since ADD_in_Grid looks schedule numbers up in it.
        rSchedule.Fill_Schedule(rSch, FormingQry)
        FillGrid(MyType)
        ' Any Tag other than "PL" is captioned as a Balance Sheet.
        Me.Text = "Vertical Form [" & IIf(MyType = "PL", "Profit/Loss", "Balance Sheet") & "]"
        rSchedule = Nothing

        ' P&L Transfer from P&L Account
        If MyType = "PL" Then
            ' Profit and Loss only: two closing rows are appended below the layout. For example, a
            ' brought-forward 100 and a current result of 200 show 100.00 on the first row and
            ' 300.00 on the second. A zero amount leaves its cell blank.
            Dim rg As New VallavexGrid(Grid)

            rg.RowAdd()
            rg.SetText("Balance B/F from Previous Year", 1, rg.Rows() - 1, -1)
            If PLQry <> 0 Then rg.SetText(Format(PLQry, "###0.00"), 3, rg.Rows() - 1, -1)
            If PYBal <> 0 Then rg.SetText(Format(PYBal, "###0.00"), 4, rg.Rows() - 1, -1)

            rg.RowAdd()
            rg.SetText("Balance Trfd. to Balance Sheet", 1, rg.Rows() - 1, -1)
            If ACrYearBal + PLQry <> 0 Then rg.SetText(Format(ACrYearBal + PLQry, "###0.00"), 3, rg.Rows() - 1, -1)
            If APYBal + PYBal <> 0 Then rg.SetText(Format(APYBal + PYBal, "###0.00"), 4, rg.Rows() - 1, -1)

            ' Column 16 "True" and column 7 "Bold" mark the transferred-balance row as underlined
            ' and bold, the same flags ADD_in_Grid writes.
            rg.SetText("True", 16, rg.Rows() - 1, -1)
            rg.SetText("Bold", 7, rg.Rows() - 1, -1)
            rg.RowFont(rg.Rows() - 1, FontStyle.Bold, -1)
        End If

        ' Restores the transfer account's original balances, undoing the temporary addition now
        ' that the grid holds the figures. It must run after FillGrid has read them.
        ExecuteSQL("UPDATE " & Temp_Account & " SET  A_Bal =" & PLQry & " , A_pBal =" & PYBal & " WHERE Code='" & Trim(AMCode) & "' AND A_Type='" & Trim(CrYearTransfer) & "' AND A_ID = " & PLTransferLnk & " ", CnnSQL)

        ' GetBSDetails runs last because it colours rows that must already be in Grid.
        FillGrid_iTax(Me.Tag)
        GetBSDetails(Me.Tag)
    End Sub
    ''' <summary>
    ''' Runs a query that must return a column named rSum and returns the first row's value, with 0
    ''' for no row or a NULL sum. Every query passed in ends with a WHERE clause, so the appended
    ''' FormingQry condition stays valid.
    ''' </summary>
    Private Function SUM(ByVal Qry As String) As Double
        Dim rTable As VallavexTable
        SUM = 0
        rTable = New VallavexTable
        rTable.OpenTable(Qry + FormingQry + " ", CnnSQL)
        If rTable.Rows.Count > 0 Then
            SUM = Val(rTable.Rows(0).Item("rSum") & "")
        End If
        rTable.Dispose()
    End Function
    ''' <summary>
    ''' Rebuilds the main grid with 17 columns. The rest of the form reads them by index: 1 name, 2
    ''' schedule number, 3 current year, 4 previous year, 5 template code matched by Total_FromGrid,
    ''' 6 account type, 7 bold flag, 14 account id and 16 underline flag. The amount columns are
    ''' right-aligned and columns 1 to 4 are not editable.
    ''' </summary>
    Private Sub SetGrid()
        Dim rg As New VallavexGrid(Grid, 17, 1, True, True, True, 15)
        rg.SetText("Serial Number", 0, -1, 0)
        rg.SetText("Schedule No.", 2, -1, 0)
        rg.SetText("Figures as at the end of current financial year", 3, -1, 0)
        rg.SetText("Figures as at the end of previous financial year", 4, -1, 0)
        rg.SetText("Tempcode", 5, -1, 0)
        rg.SetText("Type", 6, -1, 0)
        rg.SetText("Bold", 7, -1, 0)
        rg.SetText("Cr. Year", 8, -1, 0)
        rg.SetText("Page Break", 9, -1, 0)
        rg.SetText("Font Name", 10, -1, 0)
        rg.SetText("Font Size", 11, -1, 0)
        rg.SetText("NOT PRINT", 12, -1, 0)
        rg.SetText("Collapse", 13, -1, 0)
        rg.SetText("Id", 14, -1, 0)
        rg.SetText("Group", 15, -1, 0)
        rg.SetText("UnderLine", 16, -1, 0)

        rg.SetText("", 1, -1, Grid.Width - 20)
        rg.ColAlignment(3, DataGridViewContentAlignment.TopRight)
        rg.ColAlignment(4, DataGridViewContentAlignment.TopRight)

        rg.ColEditAllow(1, False)
        rg.ColEditAllow(2, False)
        rg.ColEditAllow(3, False)
        rg.ColEditAllow(4, False)
    End Sub
    ''' <summary>
    ''' Adds one grid row per account whose A_Key starts with Key and has the given type, in
    ''' key-then-order sequence. A non-blank TempName labels the first row with it in bold and later
    ''' rows with their own names. "'NO'" skips the first row, the head itself, and uses own names.
    ''' A blank TempName uses own names throughout.
    ''' </summary>
    Private Sub Fill_Child(ByVal AType As String, ByVal Key As String, ByVal TempName As String, ByVal A_TempCode As String)
        Dim rTable As New VallavexTable
        Dim rTable1 As New VallavexTable
        Dim ASum As Boolean = True
        Dim LastKey As String = ""
        Dim AFlag As Boolean = False
        If Trim(TempName) <> "" Then AFlag = True
        Dim xCount As Double = 0
        If TempName = "'NO'" Then
            xCount = 1
            AFlag = False
        End If

        rTable.OpenTable("SELECT A_ID,A_group,A_Name,A_Bal,A_pBal,A_Exp,A_pKey,A_Key,A_Path,A_Format FROM " & Temp_Account & " WHERE A_Key LIKE '" & Key & "%'  AND  rtrim(A_Type)='" & Trim(AType) & "' AND rtrim(Code)='" & Trim(AMCode) & "' " & FormingQry & " ORDER BY A_key,A_Order ", CnnSQL)
        For g As Integer = xCount To rTable.Rows.Count - 1
            If AFlag = False Then
                TempName = Trim(rTable.Rows(g).Item("A_Name") & "")
            End If
            ASum = rTable.Rows(g).Item("A_Exp")
            ' After a collapsed row (A_Exp false) is added, its descendants are skipped because
            ' ADD_in_Grid already showed their total on it. For example, after collapsed key
            ' "1.2", pKey "1.2.1" is skipped, while "1.3" clears LastKey and is added.
            If LastKey <> "" Then
                If LastKey = Mid(rTable.Rows(g).Item("A_pKey"), 1, Len(LastKey)) Then
                    GoTo skip
                Else
                    LastKey = ""
                End If
            End If
            ' A_group is passed as the group flag and AFlag as Bold, so only the labelled first
            ' row is bold.
            ADD_in_Grid(TempName, A_TempCode, Val(rTable.Rows(g).Item("A_Bal") & ""), Val(rTable.Rows(g).Item("A_pBal") & ""), ASum, rTable.Rows(g).Item("A_key"), AType, rTable.Rows(g).Item("A_pKey"), rTable.Rows(g).Item("A_group"), AFlag, rTable.Rows(g).Item("A_Format"), False, Val(rTable.Rows(g).Item("A_ID") & ""))
            If ASum = False Then
                LastKey = rTable.Rows(g).Item("A_Key")
            End If
skip:
            ' Both paths reach this line, so only the first iteration can use TempName.
            AFlag = False
        Next
        rTable.Dispose()
    End Sub
    ''' <summary>
    ''' Walks the layout rows for the form type in v_id order. Template codes starting with "TOT"
    ''' become computed totals, blank codes become headings, and any other code pulls the matching
    ''' account subtree. Totals read only rows already in the grid, so each total must come after
    ''' the rows it refers to.
    ''' </summary>
    Private Sub FillGrid(ByVal mType As String)
        SetGrid()
        Dim rTable0 As New VallavexTable
        Dim rTable1 As New VallavexTable
        Dim rTable2 As New VallavexTable

        Dim a_lnk As String = ""
        Dim a_name As String = ""
        Dim vName As String = ""
        Dim i As Integer = 0
        Dim ASum, ASum_P As Double
        Dim fColumn As String

        ASum = 0
        ASum_P = 0
        fColumn = ""
        Dim rg As New VallavexGrid(Grid)

        rTable0.OpenTable("SELECT * FROM M_Vertical_Form WHERE rtrim(v_type)='" & Trim(mType) & "' AND v_name IS NOT NULL ORDER BY v_id ", CnnSQL)
        If rTable0.Rows.Count > 0 Then
            For i = 0 To rTable0.Rows.Count - 1
                vName = Trim(rTable0.Rows(i).Item("V_Descr") & "")
                If vName = "" Then vName = "Total"

                If Mid(Trim(rTable0.Rows(i).Item("v_TempCode") & ""), 1, 3) = "TOT" Then
                    ' v_name holds the expression of template codes, such as "A+B-C"; the total
                    ' row is underlined.
                    ADD_in_Grid(Trim(rTable0.Rows(i).Item("v_name") & ""), vName, True)
                Else
                    If Trim(rTable0.Rows(i).Item("V_TempCode") & "") = "" Then
                        ' An empty expression yields zero amounts, so this adds a bold heading
                        ' showing v_name with blank amount cells.
                        ADD_in_Grid("", Trim(rTable0.Rows(i).Item("v_name") & ""), False)
                    Else
                        ' Only the first account found for the template code drives the rows
                        ' below.
                        rTable1.OpenTable("SELECT A_Type,A_pKey,A_Key,A_Name,A_Id FROM " & Temp_Account & " WHERE rtrim(Code)='" & Trim(AMCode) & "' AND  A_name IS NOT NULL AND A_tempCode='" & Trim(rTable0.Rows(i).Item("v_TempCode") & "") & "' " & FormingQry & "  ", CnnSQL)
                        If rTable1.Rows.Count > 0 Then
                            vName = rTable0.Rows(i).Item("V_Descr") & ""
                            If Trim(vName) = "" Then vName = Trim(rTable0.Rows(i).Item("v_name") & "")
                            ' The fixed-asset head is shown as a heading plus Gross Block, Total
                            ' Dep. and Net Block rows. Their current and previous figures are sums
                            ' over U_ComAssets for the account code. GetAM_Value relies on these
                            ' three rows following the heading directly.
                            If Val(rTable1.Rows(0).Item("A_Id")) = 1 And Trim(rTable1.Rows(0).Item("A_Type")) = "Assets" Then
                                fColumn = " sum(f_gross) As fGross, sum(f_dep) As fDep, sum(f_net) As fNet, sum(f_pgross) As fpGross, sum(f_pdep) As fpDep, sum(f_pnet) As fPNet  "
                                rTable2.OpenTable("SELECT " & fColumn & " FROM U_ComAssets WHERE code='" & Trim(AMCode) & "'", CnnSQL)
                                If rTable2.Rows.Count > 0 Then
                                    If Trim(vName) = "" Then vName = rTable1.Rows(0).Item("A_Name")
                                    ' A_Exp True and A_Group False stop ADD_in_Grid from summing
                                    ' or skipping, so the heading has no amounts. Its id and
                                    ' "Assets" in columns 14 and 6 make it linkable.
                                    ADD_in_Grid(vName, "", 0, 0, True, rTable1.Rows(0).Item("A_key"), "Assets", rTable1.Rows(0).Item("A_pKey"), False, True, False, False, Val(rTable1.Rows(0).Item("A_Id")))

                                    ' An empty SchNo with ".0" added to the parent key indents
                                    ' these rows past LastSpace. This overload writes no type into
                                    ' column 6, so these rows cannot be linked on their own.
                                    ADD_in_Grid("Gross Block ", Val(rTable2.Rows(0).Item("fgross") & ""), Val(rTable2.Rows(0).Item("fpgross") & ""), rTable1.Rows(0).Item("A_pKey") & ".0", "", rTable1.Rows(0).Item("A_Key"), rTable1.Rows(0).Item("A_Type"), False, False, False)
                                    ADD_in_Grid("Total Dep.", Val(rTable2.Rows(0).Item("fdep") & ""), Val(rTable2.Rows(0).Item("fpDep") & ""), rTable1.Rows(0).Item("A_pKey") & ".0", "", rTable1.Rows(0).Item("A_Key"), rTable1.Rows(0).Item("A_Type"), False, False, False)
                                    ADD_in_Grid("Net Block", Val(rTable2.Rows(0).Item("fnet") & ""), Val(rTable2.Rows(0).Item("fpNet") & ""), rTable1.Rows(0).Item("A_pKey") & ".0", "", rTable1.Rows(0).Item("A_Key"), rTable1.Rows(0).Item("A_Type"), False, False, False)
                                End If
                            Else
                                ' A "BLANK" descriptor with a blank v_name becomes the "'NO'"
                                ' marker, which makes Fill_Child drop the head row.
                                If vName = "BLANK" And Trim(rTable0.Rows(i).Item("v_name") & "") = "" Then vName = "'NO'"
                                ASum = SUM("SELECT sum(A_bal) As rSum FROM " & Temp_Account & " WHERE A_group=0  AND A_Key Like '" & rTable1.Rows(0).Item("A_Key") & "%' AND rtrim(Code)='" & Trim(AMCode) & "'  AND A_Type='" & Trim(rTable1.Rows(0).Item("A_Type")) & "'")
                                ASum_P = SUM("SELECT sum(A_pbal) As rSum FROM " & Temp_Account & " WHERE A_Group=0 AND A_Key Like '" & rTable1.Rows(0).Item("A_Key") & "%' AND rtrim(Code)='" & Trim(AMCode) & "'  AND A_Type='" & Trim(rTable1.Rows(0).Item("A_Type")) & "'")

                                ' A subtree whose leaf totals are zero in both years is left out
                                ' entirely.
                                If ASum <> 0 Or ASum_P <> 0 Then
                                    Fill_Child(rTable1.Rows(0).Item("A_Type") & "", rTable1.Rows(0).Item("A_Key") & "", vName, Trim(rTable0.Rows(i).Item("V_TempCode") & ""))
                                End If
                            End If
                        End If
                        rTable1.Dispose()
                    End If
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Adds a total row from an expression of template codes joined by + and -, each summed over
    ''' matching grid rows by Total_FromGrid. "$" is appended as a terminator so the last code is
    ''' also processed. For example, "T1+T2-T3" with totals 100, 50 and 30 gives 120; the first code
    ''' has no sign and is added.
    ''' </summary>
    Private Sub ADD_in_Grid(ByVal V_Name As String, Optional ByVal vName As String = "Total", Optional ByVal UnderLine As Boolean = False)
        Dim tName As String = ""
        Dim SignStr As String = ""
        Dim Start As Double = 1
        Dim TAmt, TAmt_P As Double
        Dim CAmt, CAmt_P As Double
        Dim i As Integer

        CAmt = 0
        CAmt_P = 0
        TAmt = 0
        TAmt_P = 0
        If V_Name <> "" Then
            V_Name = V_Name & "$"
            For i = 0 To V_Name.Length - 1
                If V_Name(i) = "+" Or V_Name(i) = "-" Or V_Name(i) = "$" Then
                    ' i is 0-based while Mid is 1-based, so this takes the code that ends just
                    ' before the operator at index i. Start then moves past the operator.
                    tName = Mid(V_Name, Start, i + 1 - Start)
                    TAmt = 0
                    TAmt_P = 0
                    Total_FromGrid(tName, TAmt, TAmt_P)
                    If SignStr = "" Or SignStr = "+" Then
                        CAmt = CAmt + TAmt
                        CAmt_P = CAmt_P + TAmt_P
                    ElseIf SignStr = "-" Then
                        CAmt = CAmt - TAmt
                        CAmt_P = CAmt_P - TAmt_P
                    End If
                    Start = i + 2
                    SignStr = V_Name(i)
                End If
            Next
        End If
        ' Passes A_Exp True so the computed amounts are kept as they are, and Bold True.
        ADD_in_Grid(vName, "", CAmt, CAmt_P, True, "", "", "", False, True, False, UnderLine, 0)
    End Sub
    ''' <summary>
    ''' Adds an account row. A collapsed account (A_Exp false) replaces its balances with the sum of
    ''' leaf accounts whose parent key starts with its key, and takes a schedule number from rSch.
    ''' An expanded group row is dropped when both sums are zero. The name is indented three spaces
    ''' per dot in A_pKey.
    ''' </summary>
    Private Sub ADD_in_Grid(ByVal A_Name As String, ByVal A_TempCode As String, ByVal A_Bal As Double, ByVal A_pBal As Double, ByVal A_Exp As Boolean, ByVal A_key As String, ByVal A_Type As String, ByVal A_pKey As String, ByVal A_Group As Boolean, Optional ByVal Bold As Boolean = False, Optional ByVal A_Format As Boolean = False, Optional ByVal UnderLine As Boolean = False, Optional ByVal A_ID As Double = 0)
        Dim rg As New VallavexGrid(Grid)
        Dim DCount As Integer = 0
        Dim ASum As Double = 0
        Dim ASum_P As Double = 0
        Dim rchangePos As Integer = -1
        Dim aSno As String = ""
        Dim rTable As New VallavexTable
        If A_Exp <> True Or A_Group Then
            ASum = SUM("SELECT sum(A_bal) As rSum FROM " & Temp_Account & " WHERE A_group=0  AND A_pKey Like '" & A_key & "%' AND rtrim(Code)='" & Trim(AMCode) & "'  AND A_Type='" & Trim(A_Type) & "'")
            ASum_P = SUM("SELECT sum(A_pbal) As rSum FROM " & Temp_Account & " WHERE A_Group=0 AND A_pKey Like '" & A_key & "%' AND rtrim(Code)='" & Trim(AMCode) & "'  AND A_Type='" & Trim(A_Type) & "'")
            If A_Exp <> True Then
                A_Bal = ASum
                A_pBal = ASum_P
                ' A_Format true, an empty rSch or no match leaves the schedule cell empty. GLSch
                ' chooses the S_Alpha column over S_num.
                If A_Format <> True And rSch.Rows.Count > 0 Then
                    rchangePos = rSch.Find(A_key, A_Type)
                    If rchangePos <> -1 Then
                        If GLSch <> True Then
                            aSno = Trim(rSch.Rows(rchangePos).Item("S_num") & "")
                        Else
                            aSno = Trim(rSch.Rows(rchangePos).Item("S_Alpha") & "")
                        End If
                    End If
                End If
            Else
                If A_Group = True Then
                    If ASum = 0 And ASum_P = 0 Then
                        Exit Sub
                    End If
                End If
            End If
        End If

        ' For example, pKey "1.2.3" has two dots, giving six spaces before the name.
        DCount = DotCount(A_pKey)
        If DCount <> 0 Then
            DCount = DCount * 3
        End If
        rg.RowAdd()
        ' A row named Total, in any case and with any padding, gets an azure background and is
        ' forced bold.
        If UCase(Trim(A_Name)) = "TOTAL" Then
            rg.RowBackColor(rg.Rows() - 1, Color.Azure)
            rg.RowForeColor(rg.Rows() - 1, Color.Black)
            Bold = True
        End If
        If Bold = True Then rg.RowFont(rg.Rows() - 1, FontStyle.Bold, -1)
        rg.SetText(Space(DCount) & Trim(A_Name), 1, rg.Rows() - 1, -1)
        rg.SetText(Trim(A_TempCode), 5, rg.Rows() - 1, -1)
        rg.SetText(Trim(IIf(Bold = True, "Bold", "")), 7, rg.Rows() - 1, -1)
        rg.SetText(Trim(A_Type), 6, rg.Rows() - 1, -1)
        ' The account id in column 14 and the type in column 6 are the key that every link handler
        ' matches on.
        rg.SetText(Trim(A_ID), 14, rg.Rows() - 1, -1)
        If rchangePos <> -1 Then rg.SetText(aSno, 2, rg.Rows() - 1, -1)
        If A_Bal <> 0 Then rg.SetText(A_Bal, 3, rg.Rows() - 1, -1)
        If A_pBal <> 0 Then rg.SetText(A_pBal, 4, rg.Rows() - 1, -1)
        rg.SetText(UnderLine, 16, rg.Rows() - 1, -1)
    End Sub
    ''' <summary>
    ''' Adds a row with the amounts given; FillGrid uses it for the fixed-asset block. Group rows
    ''' are dropped when both leaf sums are zero. A non-empty SchNo stores DotCount of A_pKey in
    ''' LastSpace, leaves the row unindented and makes it bold. "Forming" sets LastSpace without
    ''' writing a schedule number.
    ''' </summary>
    Private Sub ADD_in_Grid(ByVal A_Name As String, ByVal A_Bal As Double, ByVal A_pBal As Double, ByVal A_pKey As String, ByVal SchNo As String, ByVal A_Key As String, ByVal A_Type As String, ByVal A_Group As Boolean, Optional ByVal Bold As Boolean = False, Optional ByVal UnderLine As Boolean = False)
        Dim rg As New VallavexGrid(Grid)
        Dim DCount As Integer = 0
        Dim ASum As Double = 0
        Dim ASum_P As Double = 0
        Dim rchangePos As Integer = -1

        If A_Group = True Then
            ASum = SUM("SELECT sum(A_bal) As rSum FROM " & Temp_Account & " WHERE A_group=0  AND A_pKey Like '" & A_Key & "%' AND rtrim(Code)='" & Trim(AMCode) & "'  AND A_Type='" & Trim(A_Type) & "'")
            ASum_P = SUM("SELECT sum(A_pbal) As rSum FROM " & Temp_Account & " WHERE A_Group=0 AND A_pKey Like '" & A_Key & "%' AND rtrim(Code)='" & Trim(AMCode) & "'  AND A_Type='" & Trim(A_Type) & "'")
            If ASum = 0 And ASum_P = 0 Then
                Exit Sub
            End If
        End If

        If A_pKey <> "" Then
            If Trim(SchNo) <> "" Or SchNo = "Forming" Then
                LastSpace = DotCount(A_pKey)
            Else
                ' The indent is relative to the last stored base. For example, LastSpace 0 and
                ' pKey "1.0" give one dot, so three spaces.
                DCount = DotCount(A_pKey) - LastSpace
            End If
        End If

        If DCount <> 0 Then
            DCount = DCount * 3
        End If

        rg.RowAdd()
        If Bold = True Or Trim(SchNo) <> "" Then
            rg.RowFont(rg.Rows() - 1, FontStyle.Bold, -1)
            Bold = True
        End If
        rg.SetText(Space(DCount) & Trim(A_Name), 1, rg.Rows() - 1, -1)
        rg.SetText(Trim(IIf(Bold = True, "Bold", "")), 7, rg.Rows() - 1, -1)
        If SchNo <> "Forming" Then rg.SetText(SchNo, 2, rg.Rows() - 1, -1)

        If A_Bal <> 0 Then rg.SetText(A_Bal, 3, rg.Rows() - 1, -1)
        If A_pBal <> 0 Then rg.SetText(A_pBal, 4, rg.Rows() - 1, -1)
        rg.SetText(UnderLine, 16, rg.Rows() - 1, -1)
    End Sub
    ''' <summary>
    ''' Sums columns 3 and 4 of every grid row whose column 5 equals Temp and returns the sums
    ''' through B1 and B2; with no match both stay 0.
    ''' </summary>
    Private Sub Total_FromGrid(ByVal Temp As String, ByRef B1 As Double, ByRef B2 As Double)
        Dim i As Integer

        B1 = 0
        B2 = 0
        For i = 0 To Grid.Rows.Count - 1
            If Trim(Grid.Item(5, i).Value) = Temp Then
                B1 = B1 + Val(ValR(Grid.Item(3, i).Value))
                B2 = B2 + Val(ValR(Grid.Item(4, i).Value))
            End If
        Next
    End Sub
    ''' <summary>
    ''' Counts dots by repeated InStr, each search starting just past the previous dot. For "1.2.3",
    ''' dots are found at positions 2 and 4, stPos then becomes 5 and ends the loop, so the result
    ''' is 2. An empty string gives 0.
    ''' </summary>
    Private Function DotCount(ByVal pkey As String) As Integer
        DotCount = 0
        Dim stPos As Integer = 1
        Do While stPos < pkey.Length
            If InStr(stPos, pkey, ".") > 0 Then
                DotCount = DotCount + 1
            Else
                Exit Do
            End If
            stPos = Val(InStr(stPos, pkey, ".")) + 1
        Loop
    End Function
    '*****************************************************************************************************************************************************************************************************
    '  For Vertical Form [ Link with iTax]
    '*****************************************************************************************************************************************************************************************************
    Private Sub SetGrid_iTax()
        ' Column 0 holds the tax line number that links point to; column 1 holds its description.
        Dim rg As New VallavexGrid(GridiTax, 2, 1, True, True, True, 15)
        rg.SetText("ID", 0, -1, 0)
        rg.SetText("Name", 1, -1, GridiTax.Width - 20)
    End Sub
    ''' <summary>
    ''' Tax lines come from TaxAudit on CnnTax, BS_4 or PL_4 by form type, in PSLNO order. Each
    ''' description is the first non-blank of Descr1 to Descr4, indented two spaces per level; for
    ''' example, a row with only Descr3 set gets four spaces.
    ''' </summary>
    Private Sub FillGrid_iTax(ByVal Type As String)
        SetGrid_iTax()
        Dim SchType As String = ""
        If Trim(Type) = "BAL" Then
            SchType = "BS_4"
        ElseIf Trim(Type) = "PL" Then
            SchType = "PL_4"
        End If
        Dim rTable1 As New VallavexTable
        Dim ADesc As String = ""
        rTable1.OpenTable("SELECT * from TaxAudit where D_Type='" & Trim(SchType) & "' order by PSLNO", CnnTax)
        If rTable1.Rows.Count > 0 Then
            Dim iTaxName As VallavexGrid
            iTaxName = New VallavexGrid(GridiTax, rTable1.Rows.Count)
            For I As Integer = 0 To rTable1.Rows.Count - 1
                iTaxName.SetText(Val(rTable1.Value(I, "SLNO") & ""), 0, I, -1)
                If Trim(rTable1.Value(I, "Descr1") & "") <> "" Then
                    ADesc = Trim(rTable1.Value(I, "Descr1") & "")
                ElseIf Trim(rTable1.Value(I, "Descr2") & "") <> "" Then
                    ADesc = "  " & Trim(rTable1.Value(I, "Descr2") & "")
                ElseIf Trim(rTable1.Value(I, "Descr3") & "") <> "" Then
                    ADesc = "    " & Trim(rTable1.Value(I, "Descr3") & "")
                Else
                    ADesc = "      " & Trim(rTable1.Value(I, "Descr4") & "")
                End If
                iTaxName.SetText(ADesc, 1, I, -1)
            Next
        End If
        rTable1 = Nothing
    End Sub
    ''' <summary>
    ''' End terminates the whole application, not only this form; cmdXML also calls this handler
    ''' after exporting.
    ''' </summary>
    Private Sub CmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdCancel.Click
        End
    End Sub
    ''' <summary>
    ''' Pairs the selected account row with the selected tax line as "id#type#line" in lstLink and
    ''' colours the row. Only rows with a type in column 6 qualify, which leaves out headings,
    ''' totals and the asset sub-rows. Entries stay only in the list until CmdSave.
    ''' </summary>
    Private Sub cmdLink_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLink.Click
        Dim ataG As VallavexGrid
        Dim ataT As VallavexGrid
        ataG = New VallavexGrid(Grid)
        ataT = New VallavexGrid(GridiTax)

        If Trim(ataG.GetText(1, ataG.RowIndex())) <> "" And ataG.RowIndex() >= 0 And Trim(ataT.GetText(1, ataT.RowIndex())) <> "" And ataT.RowIndex() >= 0 Then
            If Trim(ataG.GetText(6, ataG.RowIndex())) <> "" Then
                Me.lstLink.Items.Add(Trim(ataG.GetText(14, ataG.RowIndex())) & "#" & Trim(ataG.GetText(6, ataG.RowIndex())) & "#" & Trim(ataT.GetText(0, ataT.RowIndex())))
                ataG.RowBackColor(ataG.RowIndex(), Color.PeachPuff)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Each list entry is first deleted from misc_items and then inserted, so repeated or already
    ''' stored pairs end as one row per account, type, tax line, company code and SpInc. The link
    ''' type BSLNK or PLLNK follows the Tag, and the list is then reloaded from the table.
    ''' </summary>
    Private Sub CmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdSave.Click
        Dim SchType As String = ""
        Dim str() As String

        If Trim(Me.Tag) = "BAL" Then
            SchType = "BSLNK"
        ElseIf Trim(Me.Tag) = "PL" Then
            SchType = "PLLNK"
        End If
        If Me.lstLink.Items.Count > 0 Then
            For I As Integer = 0 To Me.lstLink.Items.Count - 1
                str = Split(Me.lstLink.Items(I), "#")
                ExecuteSQL(GLDelS & " from misc_items where amt1=" & Val(SpInc) & " and am4=" & Val(Trim(str(0))) & " and name2='" & Trim(str(1)) & "' and Am3=" & Val(Trim(str(2))) & " and name1='" & Trim(Glcode) & "' and Type='" & Trim(SchType) & "'", CnnComp)
                ExecuteSQL("INSERT into misc_items(type,Am4,name1,name2,Am3,amt1) values('" & Trim(SchType) & "'," & Trim(str(0)) & ",'" & Glcode & "','" & Trim(str(1)) & "'," & Trim(str(2)) & "," & Val(SpInc) & ")", CnnComp)
            Next
            GetBSDetails(Me.Tag)
        End If
    End Sub
    ''' <summary>
    ''' Replaces lstLink with the stored links for this company code, SpInc and form type. It then
    ''' colours the first grid row matching each link's account id and type; a link whose account is
    ''' not in the grid colours nothing.
    ''' </summary>
    Private Sub GetBSDetails(ByVal Type As String)
        Dim str() As String
        Dim SchType As String = ""
        If Trim(Type) = "BAL" Then
            SchType = "BSLNK"
        ElseIf Trim(Type) = "PL" Then
            SchType = "PLLNK"
        End If
        Dim rTable As New VallavexTable
        Dim i As Integer = 0
        Me.lstLink.Items.Clear()
        rTable.OpenTable("SELECT * from misc_items where amt1=" & Val(SpInc) & " and name1='" & Glcode & "' and type='" & Trim(SchType) & "'", CnnComp)
        If rTable.Rows.Count > 0 Then
            For i = 0 To rTable.Rows.Count - 1
                Me.lstLink.Items.Add(Trim(rTable.Value(i, "Am4") & "") & "#" & Trim(rTable.Value(i, "name2") & "") & "#" & Trim(rTable.Value(i, "Am3") & ""))
            Next
        End If
        rTable = Nothing

        Dim ataG As VallavexGrid
        Dim j As Integer
        ataG = New VallavexGrid(Grid)
        For j = 0 To Me.lstLink.Items.Count - 1
            str = Split(Me.lstLink.Items(j), "#")
            i = 0
            Do While i < ataG.Rows()
                If Val(Trim(str(0))) = Val(ataG.GetText(14, i)) And Trim(str(1)) = Trim(ataG.GetText(6, i)) Then
                    ataG.RowBackColor(i, Color.PeachPuff)
                    Exit Do
                End If
                i = i + 1
            Loop
        Next
    End Sub
    ''' <summary>
    ''' The link panel grid holds id, name and type; cmdDel reads columns 0 and 2.
    ''' </summary>
    Private Sub SetGrid_Link()
        Dim rg As New VallavexGrid(Me.GridLink, 3, 1, True, True, True, 15)
        rg.SetText("ID", 0, -1, 0)
        rg.SetText("Name", 1, -1, Me.GridLink.Width - 20)
        rg.SetText("Atype", 2, -1, 0)
    End Sub
    ''' <summary>
    ''' Lists each linked account for tax line iTaxID that is also in the main grid, showing the
    ''' grid row's displayed name. The panel's Tag and label keep the line id and name so cmdDel can
    ''' refresh it. The panel is centred and shown only when at least one row was found, and Panel2
    ''' stays disabled until cmdBack.
    ''' </summary>
    Private Sub FillGrid_Link(ByVal iTaxID As String, ByVal iTaxName As String)
        SetGrid_Link()
        Me.lbliTax.Text = iTaxName
        Me.PLink.Tag = iTaxID
        Dim str() As String
        Dim TGrid As VallavexGrid
        Dim itGrid As VallavexGrid

        TGrid = New VallavexGrid(Grid)
        itGrid = New VallavexGrid(Me.GridLink)

        Dim j As Integer = 0
        Dim f As Boolean

        f = False
        For i As Integer = 0 To Me.lstLink.Items.Count - 1
            str = Split(Me.lstLink.Items(i), "#")
            If Val(Trim(str(2))) = Val(iTaxID) Then
                j = 0
                Do While j < TGrid.Rows()
                    If Val(Trim(str(0))) = Val(TGrid.GetText(14, j)) And Trim(str(1)) = Trim(TGrid.GetText(6, j)) Then
                        itGrid.RowAdd()
                        itGrid.SetText(Trim(str(0)), 0, itGrid.Rows() - 1, -1)
                        itGrid.SetText(Trim(TGrid.GetText(1, j)), 1, itGrid.Rows() - 1, -1)
                        itGrid.SetText(Trim(str(1)), 2, itGrid.Rows() - 1, -1)
                        f = True
                        Exit Do
                    End If
                    j = j + 1
                Loop
            End If
        Next

        If f = True Then
            Call SetCenter(Me, Me.PLink)
            Me.Panel2.Enabled = False
            Me.PLink.Enabled = True
            Me.PLink.Visible = True
        End If
    End Sub
    Private Sub GridiTax_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridiTax.DoubleClick
        Dim itax As VallavexGrid
        itax = New VallavexGrid(Me.GridiTax)

        If Trim(itax.GetText(1, itax.RowIndex())) <> "" And itax.RowIndex() >= 0 Then FillGrid_Link(Trim(itax.GetText(0, itax.RowIndex())), Trim(itax.GetText(1, itax.RowIndex())))
    End Sub
    ''' <summary>
    ''' Opens the link panel for the tax line this account row points to, taking the first link
    ''' found; unlinked rows do nothing.
    ''' </summary>
    Private Sub Grid_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Grid.DoubleClick
        Dim atag, aID As String
        Dim amt As VallavexGrid
        amt = New VallavexGrid(Grid)

        If Trim(amt.GetText(1, amt.RowIndex())) <> "" And amt.RowIndex() >= 0 Then
            atag = GetiTaxID(Trim(Trim(amt.GetText(14, amt.RowIndex()))), Trim(amt.GetText(6, amt.RowIndex())))
            If atag <> "" Then
                aID = GetiTaxName(atag)
                FillGrid_Link(atag, Trim(aID))
            End If
        End If

    End Sub
    ''' <summary>
    ''' Returns the line number of the first list entry whose id matches numerically and whose type
    ''' matches exactly, or "" when the row is unlinked.
    ''' </summary>
    Private Function GetiTaxID(ByVal AMID As String, ByVal AType As String) As String
        Dim str() As String
        Dim i As Integer
        If Me.lstLink.Items.Count > 0 Then
            For i = 0 To Me.lstLink.Items.Count - 1
                str = Split(Me.lstLink.Items(i), "#")
                If Val(Trim(str(0))) = Val(AMID) And Trim(str(1)) = AType Then
                    Return Trim(str(2))
                End If
            Next
        End If
        Return ""
    End Function
    ''' <summary>
    ''' Returns the description of the GridiTax row with that line number, or "" if there is none.
    ''' </summary>
    Private Function GetiTaxName(ByVal iTaxID As String) As String
        Dim itax As VallavexGrid
        itax = New VallavexGrid(Me.GridiTax)
        Dim i As Integer
        If itax.Rows() > 0 Then
            For i = 0 To itax.Rows() - 1
                If Val(iTaxID) = Val(itax.GetText(0, i)) Then
                    Return Trim(itax.GetText(1, i))
                End If
            Next
        End If
        Return ""
    End Function
    Private Sub cmdBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBack.Click
        Me.Panel2.Enabled = True
        Me.PLink.Visible = False
    End Sub
    ''' <summary>
    ''' Removes stored links for the account selected in the panel, matching company code, SpInc,
    ''' form type, account id and type. The filter has no tax-line condition. The grid, the list and
    ''' the panel are then rebuilt in that order, so the panel matches against fresh rows.
    ''' </summary>
    Private Sub cmdDel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDel.Click
        Dim SchType As String = ""
        If Trim(Me.Tag) = "BAL" Then
            SchType = "BSLNK"
        ElseIf Trim(Me.Tag) = "PL" Then
            SchType = "PLLNK"
        End If
        Dim Link As VallavexGrid
        Dim atag As VallavexGrid
        Link = New VallavexGrid(Me.GridLink)
        atag = New VallavexGrid(Me.GridLink)

        If Trim(Link.GetText(1, Link.RowIndex())) <> "" And Link.RowIndex() >= 0 Then
            ExecuteSQL(GLDelS & " from misc_items where amt1=" & Val(SpInc) & " and name2='" & Trim(Link.GetText(2, Link.RowIndex())) & "' and Am4=" & Val(Trim(atag.GetText(0, atag.RowIndex()))) & " and name1='" & Trim(Glcode) & "' and Type='" & Trim(SchType) & "'", CnnComp)
            FillGrid(Me.Tag)
            GetBSDetails(Me.Tag)
            FillGrid_Link(Me.PLink.Tag, Me.lbliTax.Text)
        End If
    End Sub
    ''' <summary>
    ''' Reads current-year amounts for an account from the grid. For the fixed-asset head it returns
    ''' column 3 of the three rows right after it (gross, depreciation, net) joined with "#",
    ''' relying on FillGrid's row order. Any other id returns column 3 of the first row with that
    ''' id, without checking the type. Returns "" when nothing is found.
    ''' </summary>
    Private Function GetAM_Value(ByVal AMID As String, ByVal Atype As String) As String
        Dim amt As VallavexGrid
        amt = New VallavexGrid(Grid)
        Dim i As Integer
        If amt.Rows() > 0 Then
            If Val(AMID) = 1 And Atype = "Assets" Then ' Fixed Assets
                For i = 0 To amt.Rows() - 1
                    If Val(AMID) = Val(amt.GetText(14, i)) And Trim(amt.GetText(6, i)) = Atype Then
                        Return Trim(amt.GetText(3, i + 1)) & "#" & Trim(amt.GetText(3, i + 2)) & "#" & Trim(amt.GetText(3, i + 3))
                    End If
                Next
            Else
                For i = 0 To amt.Rows() - 1
                    If Val(AMID) = Val(amt.GetText(14, i)) Then Return Trim(amt.GetText(3, i))
                Next
            End If
        End If
        Return ""
    End Function
    ''' <summary>
    ''' Exports linked figures to JALRIVIAGeneral under NEWBAL or NEWPL. It first clears this code's
    ''' rows for that type and SpInc, then inserts one row per link with the tax line number in amt1
    ''' and the amount, added to what GetExistingValue returns, in name8.
    ''' </summary>
    Private Sub cmdXML_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdXML.Click
        Dim stype As String = ""
        Dim str() As String
        Dim AMValue As String
        Dim memtot As Double
        Dim rTable1 As VallavexTable

        If Trim(Me.Tag) = "BAL" Then
            stype = "NEWBAL"
        ElseIf Trim(Me.Tag) = "PL" Then
            stype = "NEWPL"
        End If

        AMValue = ""
        If Me.lstLink.Items.Count > 0 Then
            ExecuteSQL("DELETE from JALRIVIAGeneral where code='" & Trim(Glcode) & "' and type='" & Trim(stype) & "' and amt2=" & Val(SpInc), CnnBal)
            For k As Integer = 0 To Me.lstLink.Items.Count - 1
                str = Split(Me.lstLink.Items(k), "#")
                ' A fixed-asset link writes three rows, at the linked line number plus 1, 2 and 3,
                ' for gross, depreciation and net.
                If Val(Trim(str(0))) = 1 And Trim(str(1)) = "Assets" Then ' Fixed Assets
                    Dim FassetTot() As String = Split(GetAM_Value(str(0), str(1)), "#")

                    memtot = GetExistingValue(Val(Trim(str(2))) + 1)
                    memtot = memtot + Val(FassetTot(0))
                    ExecuteSQL("INSERT into JALRIVIAGeneral(code,type,name8,amt2,amt1,name7) values('" & Trim(Glcode) & "','" & Trim(stype) & "'," & Val(memtot) & "," & Val(SpInc) & "," & Val(Trim(str(2))) + 1 & ",'" & Glstatus & "')", CnnBal)

                    memtot = GetExistingValue(Val(Trim(str(2))) + 2)
                    memtot = memtot + Val(FassetTot(1))
                    ExecuteSQL("INSERT into JALRIVIAGeneral(code,type,name8,amt2,amt1,name7) values('" & Trim(Glcode) & "','" & Trim(stype) & "'," & Val(memtot) & "," & Val(SpInc) & "," & Val(Trim(str(2))) + 2 & ",'" & Glstatus & "')", CnnBal)

                    memtot = GetExistingValue(Val(Trim(str(2))) + 3)
                    memtot = memtot + Val(FassetTot(2))
                    ExecuteSQL("INSERT into JALRIVIAGeneral(code,type,name8,amt2,amt1,name7) values('" & Trim(Glcode) & "','" & Trim(stype) & "'," & Val(memtot) & "," & Val(SpInc) & "," & Val(Trim(str(2))) + 3 & ",'" & Glstatus & "')", CnnBal)
                Else
                    ' Other accounts take their amount from GetTotal, called with the id, the type
                    ' and the account code, rather than from the grid.
                    AMValue = GetTotal(Val(Trim(str(0))), Trim(str(1)), AMCode)

                    memtot = GetExistingValue(Trim(str(2)))
                    memtot = memtot + Val(AMValue)
                    ExecuteSQL("INSERT into JALRIVIAGeneral(code,type,name8,amt2,amt1,name7) values('" & Trim(Glcode) & "','" & Trim(stype) & "'," & Val(memtot) & "," & Val(SpInc) & "," & Val(Trim(str(2))) & ",'" & Glstatus & "')", CnnBal)
                End If
            Next
            ' Re-queries until the inserted rows can be read back, then ends the application
            ' through CmdCancel_Click.
            Do
                rTable1 = New VallavexTable
                rTable1.OpenTable("SELECT * from JALRIVIAGeneral where amt2=" & Val(SpInc) & " and code='" & Trim(Glcode) & "' and type='" & Trim(stype) & "'", CnnBal)
                If rTable1.Rows.Count > 0 Then Exit Do
                rTable1 = Nothing
            Loop
            Call CmdCancel_Click(sender, e)
        Else
            ' With nothing linked, only the message is shown and no table is changed.
            MsgBox("No Data to Import.", MsgBoxStyle.Information, GLMDATitle & ":- Information")
        End If
    End Sub
    Private Function GetExistingValue(ByVal iTaxNO As String) As Double
        Dim rTable As VallavexTable
        rTable = New VallavexTable
        rTable.OpenTable("", CnnBal)
        If rTable.Rows.Count > 0 Then
            Return Val(rTable.Value(0, "name8") & "")
        Else
            rTable = Nothing
            Return 0
        End If
    End Function
    ''' <summary>
    ''' Hides this form and shows frmAss modally; nothing here shows this form again afterwards.
    ''' </summary>
    Private Sub CmdAssessee_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdAssessee.Click
        Me.Hide()
        My.Forms.frmAss.ShowDialog()
    End Sub

End Class
