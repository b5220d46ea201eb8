''' <summary>
''' The ITR-6 fillers (frmITR6). Each section's figures are the client's rows of ret_itr6: sect names
''' the section's table, xmlhead its element ("table.element" where the name repeats in the section)
''' and figure the value; a list table (Lists6) gets one row for each slno of its own sect. Elements
''' with no figure keep the default of eReturn\ITR-6_*.xsd. A section whose table the year's schema
''' lacks is left out.
''' </summary>
Partial Public Class clsMain
    Private Const Lists6 As String = ",AssesseeRep,AuditDetails,KeyPersons,ShareHolderInfo,NatureOfBusiness,ManfactrConcern,FinishrByProd,TradingConcern,PropertyDetails,OtherExmptIncDtls,ScheduleUD,Don100Percent,Don50PercentNoApprReqd,Don100PercentApprReqd,Don50PercentApprReqd,DoneeWithPan,SplCodeRateTax,UtilMATCredAvl,DDT,ScheduleTR,DetailsForiegnBank,TaxPayment,TCSDetails,"

    ''' <summary>The rows of ret_itr6 of one sect, as element -> figure for each slno.</summary>
    Private Function Figures6(ByVal sect As String) As Dictionary(Of Integer, Dictionary(Of String, String))
        Dim lst As New Dictionary(Of Integer, Dictionary(Of String, String))
        Dim rs As ADODB.Recordset = OpenRs("select slno, xmlhead, figure from ret_itr6 where code = ? and sect = ? order by slno", sect)
        Do While Not rs.EOF
            Dim n As Integer = Val(rs.Fields("slno").Value & "")
            If Not lst.ContainsKey(n) Then lst.Add(n, New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase))
            lst(n)(Trim(rs.Fields("xmlhead").Value & "")) = rs.Fields("figure").Value & ""
            rs.MoveNext()
        Loop
        rs.Close()
        Return lst
    End Function

    ''' <summary>
    ''' Adds a row of table tname under parent with its elements from figs ("parent.element",
    ''' "table.element", then "element"), then its nested tables. With zero, elements the schema gives
    ''' no default get 0.
    ''' </summary>
    Private Function AddRow6(ByVal das As DataSet, ByVal tname As String, ByVal parent As DataRow, ByVal figs As Dictionary(Of String, String), ByVal zero As Boolean) As DataRow
        Dim t As DataTable = das.Tables(tname)
        Dim r As DataRow = t.NewRow()
        For Each c As DataColumn In t.Columns
            If c.ColumnMapping = MappingType.Element Then
                Dim v As String = Nothing
                If Not figs.TryGetValue(parent.Table.TableName & "." & c.ColumnName, v) AndAlso Not figs.TryGetValue(tname & "." & c.ColumnName, v) Then figs.TryGetValue(c.ColumnName, v)
                If v IsNot Nothing Then
                    r(c) = v
                ElseIf zero And IsDBNull(c.DefaultValue) Then
                    r(c) = "0"
                End If
            End If
        Next
        r.SetParentRow(parent)
        t.Rows.Add(r)
        For Each rel As DataRelation In t.ChildRelations
            If rel.Nested Then
                Dim ct As String = rel.ChildTable.TableName
                If InStr(Lists6, "," & ct & ",") > 0 Then
                    ' A list under more than one parent (donees) is named with its parent.
                    Dim sect As String = ct
                    If rel.ChildTable.ParentRelations.Count > 1 Then sect = tname & "." & ct
                    For Each f As Dictionary(Of String, String) In Figures6(sect).Values
                        AddRow6(das, ct, r, f, zero)
                    Next
                Else
                    AddRow6(das, ct, r, figs, zero)
                End If
            End If
        Next
        Return r
    End Function

    ''' <summary>Fills one ITR-6 section; Nothing when ds is not an ITR-6 DataSet with that table.</summary>
    Private Function Section6(ByVal das As DataSet, ByVal tname As String, Optional ByVal zero As Boolean = False) As DataRow
        If Not das.Tables.Contains("ITR6") Or Not das.Tables.Contains(tname) Then Return Nothing
        Dim f As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each d As Dictionary(Of String, String) In Figures6(tname).Values
            For Each kv As KeyValuePair(Of String, String) In d
                f(kv.Key) = kv.Value
            Next
        Next
        Return AddRow6(das, tname, das.Tables("ITR6").Rows(0), f, zero)
    End Function

    ' ---- ITR-6 lines of the fillers ITR-3 shares: each returns True when ds is ITR-6's ----

    Private Function CreationInfo6(ByVal das As DataSet) As Boolean
        Dim r As DataRow = Section6(das, "CreationInfo")
        If r Is Nothing Then Return False
        r("XMLCreationDate") = Format(Today, "yyyy-MM-dd")
        Return True
    End Function

    ''' <summary>The return is verified on the day it is made unless a date is given.</summary>
    Private Function Verification6(ByVal das As DataSet) As Boolean
        Dim r As DataRow = Section6(das, "Verification")
        If r Is Nothing Then Return False
        If r("Date") & "" = "" Then r("Date") = Format(Today, "yyyy-MM-dd")
        Return True
    End Function

    ''' <summary>The company's name and PAN are the client's (ret_1).</summary>
    Private Function PartA_GEN16(ByVal das As DataSet) As Boolean
        If Section6(das, "PartA_GEN1") Is Nothing Then Return False
        Dim rs As ADODB.Recordset = OpenRs("select Ass_name, pan from ret_1 where code = ?")
        If rs.RecordCount > 0 Then
            das.Tables("OrgFirmInfo").Rows(0)("PAN") = Trim(rs.Fields("pan").Value & "")
            das.Tables("AssesseeName").Rows(0)("SurNameOrOrgName") = Trim(rs.Fields("Ass_name").Value & "")
        End If
        rs.Close()
        ' The return-filing section tells frmITR6 how the return is filed: 21 an updated return
        ' (139(8A)), 18 under 139(9), 15 and 16 under 153A and 153C, 19 under 92CD.
        TempRetFileSec = Trim(das.Tables("FilingStatus").Rows(0)("ReturnFileSec") & "")
        Sec1399 = (TempRetFileSec = "18") : Sec153 = (TempRetFileSec = "15" Or TempRetFileSec = "16") : Sec92CD = (TempRetFileSec = "19")
        If das.Tables("FilingStatus").Columns.Contains("ReturnType") Then GLRetType = das.Tables("FilingStatus").Rows(0)("ReturnType") & ""
        Return True
    End Function

    ''' <summary>
    ''' The tax payments are the client's ret_taxes rows of type IT. The total goes in TAXPay_2015,
    ''' which frmITR6 writes after the payments; the schedule is left out when there are none.
    ''' </summary>
    Private Function ScheduleIT6(ByVal das As DataSet) As Boolean
        If Not das.Tables.Contains("ITR6") Then Return False
        TAXPay_2015 = 0
        Dim rs As ADODB.Recordset = Taxes6("IT")
        If rs.RecordCount > 0 Then
            Dim sch As DataRow = AddRow6(das, "ScheduleIT", das.Tables("ITR6").Rows(0), New Dictionary(Of String, String), False)
            Do While Not rs.EOF
                Dim f As New Dictionary(Of String, String)
                f("BSRCode") = rs.Fields("bsr_bank").Value & ""
                f("DateDep") = JalriviaDate(rs.Fields("date_dep").Value & "")
                f("SrlNoOfChaln") = rs.Fields("sno_chal").Value & ""
                f("Amt") = Val(rs.Fields("bank_amt").Value & "")
                AddRow6(das, "TaxPayment", sch, f, False)
                TAXPay_2015 += Val(rs.Fields("bank_amt").Value & "")
                rs.MoveNext()
            Loop
        End If
        rs.Close()
        Return True
    End Function

    Private Function Taxes6(ByVal dtype As String) As ADODB.Recordset
        Return OpenRs("select * from ret_taxes where code = ? and d_type = ?", dtype)
    End Function

    ' ---- ITR-6 fillers ----

    Public Sub Form_ITR6_Details(ByVal ds As DataSet)
        Section6(ds, "Form_ITR6")
    End Sub

    Public Sub PartA_GEN2_Details(ByVal ds As DataSet)
        Section6(ds, "PartA_GEN2For6")
    End Sub

    Public Sub PartB_QD_Details(ByVal ds As DataSet)
        Section6(ds, "PARTA_QD")
        ' A manufacturing concern is one whose quantitative details hold raw materials and finished
        ' products (rows of ManfactrConcern and FinishrByProd, where frmITR6's second span starts);
        ' frmITR6's ADDManu then writes the raw materials with their yields.
        GLManu = ds.Tables.Contains("ManfactrConcern") AndAlso ds.Tables("ManfactrConcern").Rows.Count > 0 AndAlso ds.Tables("FinishrByProd").Rows.Count > 0
    End Sub

    Public Sub PartB_TTI_Details_2012(ByVal ds As DataSet)
        Section6(ds, "PartB_TTI")
    End Sub

    Public Sub ScheduleBA_Details(ByVal ds As DataSet)
        Section6(ds, "ScheduleBA")
    End Sub

    Public Sub ScheduleHP_Details_2017(ByVal ds As DataSet)
        Section6(ds, "ScheduleHP")
    End Sub

    Public Sub CorpScheduleBP_Details(ByVal ds As DataSet)
        Section6(ds, "CorpScheduleBP")
    End Sub

    Public Sub ScheduleDPM_Details(ByVal ds As DataSet)
        Section6(ds, "ScheduleDPM")
    End Sub

    Public Sub ScheduleDOA_Details(ByVal ds As DataSet)
        Section6(ds, "ScheduleDOA")
    End Sub

    Public Sub ScheduleDEP_Details(ByVal ds As DataSet)
        Section6(ds, "ScheduleDEP")
    End Sub

    Public Sub ScheduleDCG_Details(ByVal ds As DataSet)
        Section6(ds, "ScheduleDCG")
    End Sub

    Public Sub ScheduleESR_Details(ByVal ds As DataSet)
        Section6(ds, "ScheduleESR")
    End Sub

    Public Sub Schedule80G_Details_2019(ByVal ds As DataSet)
        Section6(ds, "Schedule80G")
    End Sub

    Public Sub Schedule80_IA_Details(ByVal ds As DataSet)
        Section6(ds, "Schedule80_IA")
    End Sub

    ''' <summary>The total is the deductions of the undertakings (ret_dep1 rows of type 80IC, which
    ''' frmITR6 writes) and of the North East.</summary>
    Public Sub Schedule80_IC_Details(ByVal ds As DataSet)
        Dim r As DataRow = Section6(ds, "Schedule80_IC")
        If r Is Nothing Then Exit Sub
        Dim rs As ADODB.Recordset = OpenRs("select sum(fig_1) as tot from ret_dep1 where code = ? and d_type = '80IC'")
        r("TotSchedule80_IC") = Val(rs.Fields("tot").Value & "") + Val(ds.Tables("DeductInNorthEast").Rows(0)("TotDeductInNorthEast") & "")
        rs.Close()
    End Sub

    Public Sub ScheduleSTTC_Details(ByVal ds As DataSet)
        Section6(ds, "ScheduleSTTC")
    End Sub

    Public Sub ScheduleSI_Details_2019(ByVal ds As DataSet)
        Section6(ds, "ScheduleSI")
    End Sub

    ''' <summary>Ind AS statements (FinancialStamentFlag Y) set INDAS, which empties frmITR6's digest
    ''' before 2020 (Correction2020 clears it from 2020 on).</summary>
    Public Sub ScheduleMAT_Details(ByVal ds As DataSet)
        Dim r As DataRow = Section6(ds, "ScheduleMAT")
        If r IsNot Nothing Then INDAS = (r("FinancialStamentFlag") & "" = "Y")
    End Sub

    Public Sub ScheduleMATC_Details_2012(ByVal ds As DataSet)
        Section6(ds, "ScheduleMATC")
    End Sub

    Public Sub ScheduleDDT_Details(ByVal ds As DataSet)
        Section6(ds, "ScheduleDDT")
    End Sub

    Public Sub ScheduleFBI_Details(ByVal ds As DataSet)
        Section6(ds, "ScheduleFBI")
    End Sub

    Public Sub ScheduleFB_Details(ByVal ds As DataSet)
        Section6(ds, "ScheduleFB")
    End Sub

    Public Sub ScheduleTR1_Details_2014(ByVal ds As DataSet)
        Section6(ds, "ScheduleTR1")
    End Sub

    ''' <summary>
    ''' TCS rows are the client's ret_taxes rows of type TCS (tan, name, year, circle brought forward,
    ''' bank_amt collected, last_amt claimed); the claimed total goes in TCS_2015. Left out with none.
    ''' </summary>
    Public Sub ScheduleTCS_Details(ByVal ds As DataSet)
        If Not ds.Tables.Contains("ITR6") Then Exit Sub
        TCS_2015 = 0
        Dim rs As ADODB.Recordset = Taxes6("TCS")
        If rs.RecordCount > 0 Then
            Dim sch As DataRow = AddRow6(ds, "ScheduleTCS", ds.Tables("ITR6").Rows(0), New Dictionary(Of String, String), False)
            Do While Not rs.EOF
                Dim f As New Dictionary(Of String, String)
                f("TAN") = rs.Fields("tan").Value & ""
                f("EmployerOrDeductorOrCollecterName") = rs.Fields("name").Value & ""
                f("DeductedYr") = rs.Fields("year").Value & ""
                f("BroughtFwdTCSAmt") = Val(rs.Fields("circle").Value & "")
                f("TCSCurrFinYr") = Val(rs.Fields("bank_amt").Value & "")
                f("TCSClaimedThisYear") = Val(rs.Fields("last_amt").Value & "")
                f("TCSCreditOwnHands") = Val(rs.Fields("circle").Value & "") + Val(rs.Fields("bank_amt").Value & "") - Val(rs.Fields("last_amt").Value & "")
                AddRow6(ds, "TCSDetails", sch, f, False)
                TCS_2015 += Val(rs.Fields("last_amt").Value & "")
                rs.MoveNext()
            Loop
        End If
        rs.Close()
    End Sub

    Public Sub ScheduleFBT_Details(ByVal ds As DataSet)
        Section6(ds, "ScheduleFBT")
    End Sub

    Public Sub ScheduleDDTP_Details(ByVal ds As DataSet)
        Section6(ds, "ScheduleDDTP")
    End Sub

    Public Sub ScheduleUD(ByVal ds As DataSet)
        Section6(ds, "ITRScheduleUD")
    End Sub

    Public Sub ScheduleFA_Details(ByVal ds As DataSet)
        Section6(ds, "ScheduleFA")
    End Sub

    ' ---- fillers of the older years' ITR-6 (their schemas are not shipped) ----

    Public Sub ScheduleCG_Details(ByVal ds As DataSet)
        Section6(ds, "ScheduleCG")
    End Sub

    Public Sub ScheduleCGDetails_2013(ByVal ds As DataSet)
        Section6(ds, "ScheduleCG")
    End Sub

    Public Sub ScheduleCFL_Details_2019(ByVal ds As DataSet)
        Section6(ds, "ScheduleCFL")
    End Sub

    Public Sub Schedule80G_Details(ByVal ds As DataSet)
        Section6(ds, "Schedule80G")
    End Sub

    Public Sub Schedule80G_Details_2012(ByVal ds As DataSet)
        Section6(ds, "Schedule80G")
    End Sub

    Public Sub Schedule80_IB_Details(ByVal ds As DataSet)
        Section6(ds, "Schedule80_IB")
    End Sub

    Public Sub ScheduleSI_Details_2015(ByVal ds As DataSet)
        Section6(ds, "ScheduleSI")
    End Sub

    Public Sub ScheduleMATC_Details(ByVal ds As DataSet)
        Section6(ds, "ScheduleMATC")
    End Sub

    Public Sub ScheduleTDS3_Details(ByVal ds As DataSet)
        Section6(ds, "ScheduleTDS3")
    End Sub
End Class
