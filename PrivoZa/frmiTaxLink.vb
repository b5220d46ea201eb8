Imports System.Data.Odbc
''' <summary>
''' The link between Audit Manager and iTax. ShowDialog opens the form a BAL or PL run shows
''' (LinkForm, handed in by the program's start) on a working copy of u_Account (Temp_Account).
''' The StoreDataFromXML subs keep what an XML hand-off brings in Balance.mdb JALRIVIAGeneral, by code,
''' type and SpInc: one row an item (StoreDataFromXML_IT: one row a field).
''' </summary>
Module frmiTaxLink
    Public GlJALRIVIATitle As String = GLTitle
    Public GLDelS As String = "DELETE"
    Public Temp_Account As String = ""
    Public flg_Cap As Boolean = False
    Public LinkForm As Form
    Private PLId, PLBal, PLpBal As Double, PLType As String = "", PLOn As Boolean

    Public Function ShowDialog() As DialogResult
        Temp_Account = "Temp_Account"
        ExecuteSQL("DROP TABLE " & Temp_Account, CnnSQL)
        ExecuteSQL("CREATE TABLE " & Temp_Account & " AS SELECT * FROM u_Account", CnnSQL)
        ' VB's End leaves the program without closing the form, so the copy goes when the process does.
        AddHandler AppDomain.CurrentDomain.ProcessExit, AddressOf Drop_Temp
        LinkForm.Tag = UCase(Trim(Glrep))
        Return LinkForm.ShowDialog()
    End Function
    Private Sub Drop_Temp(ByVal sender As Object, ByVal e As EventArgs)
        If Temp_Account <> "" Then ExecuteSQL("DROP TABLE " & Temp_Account, CnnSQL)
        Temp_Account = ""
    End Sub

    Public Sub StoreDataFromXML(ByVal File As String, ByVal Root As String, ByVal Table As String, ByVal SType As String)
        Dim ds As New DataSet(Root)
        ds.ReadXml(File)
        RunSQL("DELETE FROM JALRIVIAGeneral WHERE code=? AND type=? AND amt2=?", CnnBal, GlCode, SType, SpInc)
        If ds.Tables(Table) Is Nothing Then Exit Sub
        For Each R As DataRow In ds.Tables(Table).Rows
            RunSQL("INSERT INTO JALRIVIAGeneral(code,type,name8,amt2,amt1,name7) VALUES(?,?,?,?,?,?)", CnnBal, GlCode, SType, R("iTaxValue") & "", SpInc, Val(R("iTaxNo") & ""), Glstatus)
        Next
    End Sub
    ''' <summary>Each block's fields, one row a field: amt1 the block's number, name1 the field, name8 its value.</summary>
    Public Sub StoreDataFromXML_IT(ByVal File As String, ByVal Root As String, ByVal Table As String)
        Dim ds As New DataSet(Root)
        ds.ReadXml(File)
        RunSQL("DELETE FROM JALRIVIAGeneral WHERE code=? AND type='IT' AND amt2=?", CnnBal, GlCode, SpInc)
        If ds.Tables(Table) Is Nothing Then Exit Sub
        For I As Integer = 0 To ds.Tables(Table).Rows.Count - 1
            For Each C As DataColumn In ds.Tables(Table).Columns
                RunSQL("INSERT INTO JALRIVIAGeneral(code,type,name1,name8,amt2,amt1,name7) VALUES(?,'IT',?,?,?,?,?)", CnnBal, GlCode, C.ColumnName, ds.Tables(Table).Rows(I)(C) & "", SpInc, I + 1, Glstatus)
            Next
        Next
    End Sub
    Public Sub GenerateXML(ByVal Root As String, ByVal Table As String, ByVal Qry As String, ByVal File As String)
        Dim ds As New DataSet(Root), rTable As New VallavexTable
        rTable.OpenTable(Qry, CnnSQL)
        rTable.TableName = Table
        ds.Tables.Add(rTable)
        ds.WriteXml(File)
    End Sub
    ''' <summary>
    ''' For each iTax item (slno) of Qry, the total of the Audit-Manager accounts that U_AMLink links
    ''' to it for Code, written as table iTAxLink (iTaxNo, iTaxValue) under DocumentElement.
    ''' </summary>
    Public Sub GenerateXML_TABLE(ByVal Root As String, ByVal Table As String, ByVal Qry As String, ByVal File As String, ByVal Code As String)
        Dim rSlno As New VallavexTable, rLink As DataTable, rTable As New DataTable("iTAxLink"), Total As Double
        rTable.Columns.Add("iTaxNo", GetType(Double))
        rTable.Columns.Add("iTaxValue", GetType(String))
        rSlno.OpenTable(Qry, CnnSQL)
        For I As Integer = 0 To rSlno.Rows.Count - 1
            Total = 0
            rLink = GetTable("SELECT A_ID,A_Type FROM U_AMLink WHERE code=? AND slno=?", CnnSQL, Code, Val(rSlno.Value(I, "slno") & ""))
            For Each L As DataRow In rLink.Rows
                ' Only the account types that Qry asks for (an iTax BS item and a PL item may share a number).
                If InStr(Qry, "'" & Trim(L("A_Type") & "") & "'", CompareMethod.Text) > 0 Then Total = Total + Val(GetTotal(Val(L("A_ID") & ""), Trim(L("A_Type") & ""), Code))
            Next
            rTable.Rows.Add(Val(rSlno.Value(I, "slno") & ""), Total)
        Next
        rTable.WriteXml(File)
    End Sub
    ''' <summary>The current-year amount of one account of Temp_Account, as the vertical form shows it:
    ''' an account that is not expanded (A_Exp=0) shows the total of the accounts under it, and the
    ''' account that takes the year's profit has it (Process_PL, unless the caller has run it).</summary>
    Public Function GetTotal(ByVal AMID As Double, ByVal AType As String, ByVal Code As String) As String
        If Not PLOn Then Process_PL(Code) : GetTotal = GetTotal(AMID, AType, Code) : UNDO_PL(Code) : Exit Function
        Dim rTable As DataTable = GetTable("SELECT A_Key,A_Bal,A_Exp FROM " & Temp_Account & " WHERE code=? AND A_Type=? AND A_ID=?", CnnSQL, Trim(Code), Trim(AType), AMID)
        If rTable.Rows.Count = 0 Then Return ""
        If Val(rTable.Rows(0)("A_Exp") & "") <> 0 Then Return Val(rTable.Rows(0)("A_Bal") & "")
        rTable = GetTable("SELECT sum(A_Bal) FROM " & Temp_Account & " WHERE A_group=0 AND A_pKey LIKE ? AND code=? AND A_Type=?", CnnSQL, rTable.Rows(0)("A_Key") & "%", Trim(Code), Trim(AType))
        Return Val(rTable.Rows(0)(0) & "")
    End Function
    ''' <summary>The first value of Qry on Company.mdb, trimmed, or "".</summary>
    Public Function GetAM_GLCode(ByVal Qry As String) As String
        Dim rTable As New VallavexTable
        rTable.OpenTable(Qry, CnnComp)
        If rTable.Rows.Count = 0 Then Return ""
        Return Trim(rTable.Rows(0).Item(0) & "")
    End Function
    ''' <summary>True when this iTax assessee is linked to an Audit-Manager company (misc_items AMLNK).</summary>
    Public Function CheckLinking() As Boolean
        Return GetTable("SELECT name1 FROM misc_items WHERE Type='AMLNK' AND name2=? AND Am3=?", CnnComp, Trim(Glcompany), SpInc).Rows.Count > 0
    End Function
    ''' <summary>Adds this year's and last year's profit (Income less Expenditure) to the account the
    ''' company's u_misc TRANSFER row names, in Temp_Account; flg_Cap tells whether there is one.
    ''' UNDO_PL puts the account back.</summary>
    Public Sub Process_PL(ByVal Code As String)
        Dim rTable As DataTable = GetTable("SELECT M_Id,M_F1 FROM u_misc WHERE Code=? AND T_Type='TRANSFER'", CnnSQL, Trim(Code))
        PLOn = True
        flg_Cap = rTable.Rows.Count > 0
        If Not flg_Cap Then Exit Sub
        PLId = Val(rTable.Rows(0)("M_Id") & "") : PLType = Trim(rTable.Rows(0)("M_F1") & "")
        rTable = GetTable("SELECT A_Bal,A_pBal FROM " & Temp_Account & " WHERE code=? AND A_Type=? AND A_ID=?", CnnSQL, Trim(Code), PLType, PLId)
        PLBal = 0 : PLpBal = 0
        If rTable.Rows.Count > 0 Then PLBal = Val(rTable.Rows(0)("A_Bal") & "") : PLpBal = Val(rTable.Rows(0)("A_pBal") & "")
        Dim Qry As String = " FROM " & Temp_Account & " WHERE code=? AND A_Merge<>1 AND T_Type='ACCOUNT' AND A_group=0 AND A_Type="
        Dim rIncome As DataTable = GetTable("SELECT sum(A_Bal),sum(A_pBal)" & Qry & "'Income'", CnnSQL, Trim(Code))
        Dim rExpense As DataTable = GetTable("SELECT sum(A_Bal),sum(A_pBal)" & Qry & "'Expenditure'", CnnSQL, Trim(Code))
        RunSQL("UPDATE " & Temp_Account & " SET A_Bal=?, A_pBal=? WHERE code=? AND A_Type=? AND A_ID=?", CnnSQL,
               PLBal + Val(rIncome.Rows(0)(0) & "") - Val(rExpense.Rows(0)(0) & ""), PLpBal + Val(rIncome.Rows(0)(1) & "") - Val(rExpense.Rows(0)(1) & ""), Trim(Code), PLType, PLId)
    End Sub
    Public Sub UNDO_PL(ByVal Code As String)
        PLOn = False
        If flg_Cap Then RunSQL("UPDATE " & Temp_Account & " SET A_Bal=?, A_pBal=? WHERE code=? AND A_Type=? AND A_ID=?", CnnSQL, PLBal, PLpBal, Trim(Code), PLType, PLId)
    End Sub

    Private Function GetTable(ByVal Qry As String, ByVal Cnn As OdbcConnection, ByVal ParamArray Values() As Object) As DataTable
        Dim rTable As New DataTable, dAdapter As New OdbcDataAdapter(Command(Qry, Cnn, Values))
        dAdapter.Fill(rTable)
        Return rTable
    End Function
    Private Sub RunSQL(ByVal Qry As String, ByVal Cnn As OdbcConnection, ByVal ParamArray Values() As Object)
        Command(Qry, Cnn, Values).ExecuteNonQuery()
    End Sub
    Private Function Command(ByVal Qry As String, ByVal Cnn As OdbcConnection, ByVal Values() As Object) As OdbcCommand
        Dim DCmd As New OdbcCommand(Qry, Cnn)
        For Each V As Object In Values
            DCmd.Parameters.AddWithValue("?", V)
        Next
        Return DCmd
    End Function
End Module
