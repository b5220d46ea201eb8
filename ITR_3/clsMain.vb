''' <summary>
''' The section fillers of the ITR generators. Each *_Details(ds) reads the client's (Glcode) rows
''' from JALRIVIATempN.mdb through the open mdmain.con and adds its section's rows to the DataSet the
''' form read from its year's schema, parents before children. A filler only fills the tables and
''' columns that DataSet holds, so a section both returns share is filled by one method.
''' </summary>
Partial Public Class clsMain

    ''' <summary>Opens sql on mdmain.con: its first ? is the client code, the others values in turn.</summary>
    Private Function OpenRs(ByVal sql As String, ByVal ParamArray values() As String) As ADODB.Recordset
        Dim rs As New ADODB.Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = con
        cmd.CommandText = sql
        cmd.Parameters.Append(cmd.CreateParameter("code", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 255, Trim(Glcode)))
        For Each value As String In values
            cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 255, value))
        Next
        rs.Open(cmd, Type.Missing, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Return rs
    End Function

    ''' <summary>A new row of a section directly under the form's root row, or Nothing when the
    ''' DataSet has no such table.</summary>
    Private Function NewSec(ByVal ds As DataSet, ByVal name As String) As DataRow
        If Not ds.Tables.Contains(name) Then Return Nothing
        Dim row As DataRow = ds.Tables(name).NewRow
        For Each rel As DataRelation In row.Table.ParentRelations
            If rel.ParentTable.Rows.Count > 0 Then row.SetParentRow(rel.ParentTable.Rows(rel.ParentTable.Rows.Count - 1), rel)
        Next
        Return row
    End Function

    ''' <summary>A new row of table name nested in parent, or Nothing when there is no parent or no
    ''' such table.</summary>
    Private Function NewSub(ByVal parent As DataRow, ByVal name As String) As DataRow
        If parent Is Nothing OrElse Not parent.Table.DataSet.Tables.Contains(name) Then Return Nothing
        Dim row As DataRow = parent.Table.DataSet.Tables(name).NewRow
        For Each rel As DataRelation In row.Table.ParentRelations
            If rel.ParentTable Is parent.Table Then row.SetParentRow(parent, rel)
        Next
        Return row
    End Function

    ''' <summary>Sets a column only where the row's table has it.</summary>
    Private Function SetV(ByVal row As DataRow, ByVal col As String, ByVal value As Object) As DataRow
        If row IsNot Nothing AndAlso row.Table.Columns.Contains(col) AndAlso value IsNot Nothing Then row(col) = value
        Return row
    End Function

    ''' <summary>Sets columns from the record's figures, each pair given as "Column=Field".</summary>
    Private Function SetFigs(ByVal row As DataRow, ByVal rs As ADODB.Recordset, ByVal ParamArray pairs() As String) As DataRow
        For Each pair As String In pairs
            SetV(row, Split(pair, "=")(0), Fig(rs, Split(pair, "=")(1)))
        Next
        Return row
    End Function

    Private Function AddRow(ByVal row As DataRow) As DataRow
        If row IsNot Nothing Then row.Table.Rows.Add(row)
        Return row
    End Function

    Private Function Fig(ByVal rs As ADODB.Recordset, ByVal name As String) As Double
        Return Val(rs.Fields(name).Value & "")
    End Function

    Private Function Txt(ByVal rs As ADODB.Recordset, ByVal name As String) As String
        Return Trim(rs.Fields(name).Value & "")
    End Function

    Public Sub CreationInfo_Details(ByVal ds As DataSet)
        If CreationInfo6(ds) Then Exit Sub
        Dim row As DataRow = NewSec(ds, "CreationInfo")
        SetV(row, "XMLCreationDate", Today)
        AddRow(row)
    End Sub

    Public Sub Form_ITR3_Details(ByVal ds As DataSet)
        Dim row As DataRow = NewSec(ds, "Form_ITR3")
        SetV(row, "FormName", "ITR-3")
        SetV(row, "Description", "For Individuals/HUFs being partners in firms and not carrying out business or profession under any proprietorship")
        SetV(row, "AssessmentYear", Mid(Glyear, 1, 4))
        SetV(row, "SchemaVer", "Ver1.0")
        SetV(row, "FormVer", "Ver1.0")
        AddRow(row)
    End Sub

    ''' <summary>Personal information and filing status from ret_1. The surname is the last word of
    ''' Ass_name, the first name the words before it.</summary>
    Public Sub PartA_GEN1_Details(ByVal ds As DataSet)
        If PartA_GEN16(ds) Then Exit Sub
        Dim rs As ADODB.Recordset = OpenRs("select * from ret_1 where code = ?")
        If rs.RecordCount > 0 Then
            Dim gen As DataRow = AddRow(NewSec(ds, "PartA_GEN1"))
            Dim info As DataRow = NewSub(gen, "PersonalInfo")
            SetV(info, "PAN", Txt(rs, "PAN"))
            SetV(info, "DOB", JalriviaDate(Txt(rs, "DOB")))
            SetV(info, "Gender", Txt(rs, "Sex"))
            SetV(info, "Status", IIf(Fig(rs, "Status") = 2, "H", "I"))
            AddRow(info)
            Dim fullName As String = Txt(rs, "Ass_name")
            Dim nameRow As DataRow = NewSub(info, "AssesseeName")
            SetV(nameRow, "FirstName", Trim(Strings.Left(fullName, InStrRev(fullName, " "))))
            SetV(nameRow, "SurNameOrOrgName", Mid(fullName, InStrRev(fullName, " ") + 1))
            AddRow(nameRow)
            Dim addr As DataRow = NewSub(info, "Address")
            SetV(addr, "ResidenceNo", Txt(rs, "Add1"))
            SetV(addr, "RoadOrStreet", Txt(rs, "Add2"))
            SetV(addr, "LocalityOrArea", Txt(rs, "Add3"))
            SetV(addr, "CityOrTownOrDistrict", Txt(rs, "Add4"))
            SetV(addr, "StateCode", Txt(rs, "State_Code"))
            SetV(addr, "PinCode", Txt(rs, "Pin"))
            SetV(addr, "MobileNo", Txt(rs, "Mobile"))
            SetV(addr, "EmailAddress", Txt(rs, "eMail"))
            AddRow(addr)
            Dim phone As DataRow = NewSub(addr, "Phone")
            SetV(phone, "STDcode", Txt(rs, "Tel_STD"))
            SetV(phone, "PhoneNo", Txt(rs, "Tel_NO"))
            AddRow(phone)
            Dim filing As DataRow = NewSub(gen, "FilingStatus")
            SetV(filing, "DesigOfficerWardorCircle", Txt(rs, "WARD"))
            ' The section the return is filed under, as Form 1 codes it: 139 -> 11, 142 -> 12, 148 -> 13.
            Select Case Fig(rs, "R_Sec")
                Case 142
                    SetV(filing, "ReturnFileSec", "12")
                Case 148
                    SetV(filing, "ReturnFileSec", "13")
                Case Else
                    SetV(filing, "ReturnFileSec", "11")
            End Select
            SetV(filing, "ResidentialStatus", IIf(Fig(rs, "Q_NRI") = 1, "NRI", "RES"))
            AddRow(filing)
        End If
        rs.Close()
    End Sub

    Public Sub PartB_TI_Details(ByVal ds As DataSet)
        If Section6(ds, "PartB-TI") IsNot Nothing Then Exit Sub
        Dim rs As ADODB.Recordset = OpenRs("select * from ret_Comp where code = ?")
        If rs.RecordCount > 0 Then
            Dim ti As DataRow = AddRow(SetFigs(NewSec(ds, "PartB-TI"), rs, "Salaries=Fig_701", "IncomeFromHP=Fig_702", "TotalTI=Fig_741",
                "CurrentYearLoss=Fig_742", "BalanceAfterSetoffLosses=Fig_743", "BroughtFwdLossesSetoff=Fig_745", "GrossTotalIncome=Fig_744",
                "DeductionsUnderScheduleVIA=Fig_747", "TotalIncome=Fig_760", "NetAgricultureIncome=Fig_762", "AggregateIncome=Fig_763",
                "LossesOfCurrentYearCarriedFwd=Fig_764"))
            AddRow(SetFigs(NewSub(ti, "ProfBusGain"), rs, "ProfGainNoSpecBus=Fig_703", "TotProfBusGain=Fig_703"))
            Dim gain As DataRow = AddRow(SetFigs(NewSub(ti, "CapGain"), rs, "LongTerm=Fig_705", "TotalCapGains=Fig_776"))
            AddRow(SetFigs(NewSub(gain, "ShortTerm"), rs, "ShortTerm15Per=Fig_710", "ShortTermOther=Fig_704", "TotalShortTerm=Fig_3260"))
            AddRow(SetFigs(NewSub(ti, "IncFromOS"), rs, "OtherSrcThanOwnRaceHorse=Fig_706", "FromOwnRaceHorse=Fig_707", "TotIncFromOS=Fig_708"))
        End If
        rs.Close()
    End Sub

    ''' <summary>Tax computation and taxes paid from ret_Comp; the refund's bank account from
    ''' ret_1.</summary>
    Public Sub PartB_TTI_Details(ByVal ds As DataSet)
        If Section6(ds, "PartB_TTI") IsNot Nothing Then Exit Sub
        Dim rs As ADODB.Recordset = OpenRs("select * from ret_Comp where code = ?")
        If rs.RecordCount > 0 Then
            Dim tti As DataRow = AddRow(NewSec(ds, "PartB_TTI"))
            Dim tax As DataRow = AddRow(SetFigs(NewSub(tti, "ComputationOfTaxLiability"), rs, "RebateUs88E=Fig_818", "TaxPayableAfterRebate=Fig_819",
                "SurchargeOnTaxPayable=Fig_828", "EducationCess=Fig_834", "GrossTaxLiability=Fig_832", "NetTaxLiability=Fig_840",
                "AggregateTaxInterestLiability=Fig_883"))
            AddRow(SetFigs(NewSub(tax, "TaxPayableOnTI"), rs, "TaxAtNormalRatesOnAggrInc=Fig_801", "TaxAtSpecialRates=Fig_802", "TaxPayableOnTotInc=Fig_810"))
            AddRow(SetFigs(NewSub(tax, "TaxRelief"), rs, "Section89=Fig_837", "Section90and91=Fig_836", "TotTaxRelief=Fig_838"))
            AddRow(SetFigs(NewSub(tax, "IntrstPay"), rs, "IntrstPayUs234A=Fig_842", "IntrstPayUs234B=Fig_843", "IntrstPayUs234C=Fig_844", "TotalIntrstPay=Fig_880"))
            Dim paid As DataRow = AddRow(SetFigs(NewSub(tti, "TaxPaid"), rs, "BalTaxPayable=Fig_877"))
            AddRow(SetFigs(NewSub(paid, "TaxesPaid"), rs, "AdvanceTax=Fig_862", "TDS=Fig_870", "SelfAssessmentTax=Fig_888", "TotalTaxesPaid=Fig_890"))
            Dim refund As DataRow = SetFigs(NewSub(tti, "Refund"), rs, "RefundDue=Fig_896")
            Dim rsBank As ADODB.Recordset = OpenRs("select * from ret_1 where code = ?")
            If rsBank.RecordCount > 0 Then
                SetV(refund, "BankAccountNumber", Txt(rsBank, "Bank_No"))
                SetV(refund, "EcsRequired", IIf(Fig(rsBank, "BAnk_ECS") = 1, "Y", "N"))
            End If
            rsBank.Close()
            AddRow(refund)
        End If
        rs.Close()
    End Sub

    ''' <summary>The assessee's declaration, signed at the city of the address on the day the file is
    ''' made.</summary>
    Public Sub Verification_Details(ByVal ds As DataSet)
        If Verification6(ds) Then Exit Sub
        Dim rs As ADODB.Recordset = OpenRs("select * from ret_1 where code = ?")
        If rs.RecordCount > 0 Then
            Dim ver As DataRow = NewSec(ds, "Verification")
            SetV(ver, "Place", Txt(rs, "Add4"))
            SetV(ver, "Date", Today)
            AddRow(ver)
            Dim decl As DataRow = NewSub(ver, "Declaration")
            SetV(decl, "AssesseeVerName", Txt(rs, "Ass_name"))
            SetV(decl, "FatherName", Txt(rs, "Father_Name"))
            SetV(decl, "AssesseeVerPAN", Txt(rs, "PAN"))
            AddRow(decl)
        End If
        rs.Close()
    End Sub

    ''' <summary>The tax return preparer, when ret_1 names one.</summary>
    Public Sub TRP_Details(ByVal ds As DataSet)
        Dim rs As ADODB.Recordset = OpenRs("select * from ret_1 where code = ?")
        If rs.RecordCount > 0 Then
            If Txt(rs, "TRP_No") <> "" Then
                Dim trp As DataRow = NewSec(ds, "TaxReturnPreparer")
                SetV(trp, "IdentificationNoOfTRP", Txt(rs, "TRP_No"))
                SetV(trp, "NameOfTRP", Txt(rs, "TRP_Name"))
                AddRow(trp)
            End If
        End If
        rs.Close()
    End Sub

    ''' <summary>One Salaries block for each Ret_Sal row (one for each employer).</summary>
    Public Sub ScheduleS_Details(ByVal ds As DataSet)
        Dim rs As ADODB.Recordset = OpenRs("select * from Ret_Sal where code = ?")
        If rs.RecordCount > 0 Then
            Dim total As Double = 0
            While rs.EOF = False
                total = total + Fig(rs, "Fig_220")
                rs.MoveNext()
            End While
            Dim sch As DataRow = AddRow(SetV(NewSec(ds, "ScheduleS"), "TotIncUnderHeadSalaries", total))
            rs.MoveFirst()
            While rs.EOF = False
                Dim sal As DataRow = NewSub(sch, "Salaries")
                SetV(sal, "NameOfEmployer", Txt(rs, "Name"))
                SetV(sal, "PANofEmployer", Txt(rs, "PAN"))
                AddRow(sal)
                Dim addr As DataRow = NewSub(sal, "AddressDetail")
                SetV(addr, "AddrDetail", Trim(Txt(rs, "Add1") & " " & Txt(rs, "Add2") & " " & Txt(rs, "Add3")))
                SetV(addr, "PinCode", Txt(rs, "Pin"))
                AddRow(addr)
                AddRow(SetFigs(NewSub(sal, "Salarys"), rs, "Salary=Fig_201", "AllwncExemptUs10=Fig_202", "AllwncNotExempt=Fig_208",
                    "ValueOfPerquisites=Fig_204", "IncomeFromSalary=Fig_220"))
                rs.MoveNext()
            End While
        End If
        rs.Close()
    End Sub

    ''' <summary>Ret_House holds up to four properties in one row (columns ending H1 to H4); each
    ''' with an address gives a PropertyDetails block.</summary>
    Public Sub ScheduleHP_Details(ByVal ds As DataSet)
        If Section6(ds, "ScheduleHP") IsNot Nothing Then Exit Sub
        Dim rs As ADODB.Recordset = OpenRs("select * from Ret_House where code = ?")
        If rs.RecordCount > 0 Then
            Dim hp As DataRow = AddRow(SetFigs(NewSec(ds, "ScheduleHP"), rs, "RentOfEarlierYrSec25AandAA=Fig_345", "TotalIncomeChargeableUnHP=Fig_347"))
            For n As Integer = 1 To 4
                If Txt(rs, "Add_H" & n) <> "" Then
                    Dim prop As DataRow = NewSub(hp, "PropertyDetails")
                    SetV(prop, "ifLetOut", IIf(Fig(rs, "Q2_H" & n) <> 0, "Y", "N"))
                    SetV(prop, "LetOutPeriod", Fig(rs, "Q2_H" & n))
                    AddRow(prop)
                    AddRow(SetV(NewSub(prop, "AddressDetail"), "AddrDetail", Txt(rs, "Add_H" & n)))
                    AddRow(SetFigs(NewSub(prop, "Rentdetails"), rs, "AnnualLetableValue=Fig_3_H" & n, "LocalTaxes=Fig_4_H" & n, "RentNotRealized=Fig_5_H" & n,
                        "BalanceALV=Fig_6_H" & n, "ThirtyPercentOfBalance=Fig_7_H" & n, "IntOnBorwCap=Fig_8_H" & n, "IncomeOfHP=Fig_9_H" & n))
                End If
            Next
        End If
        rs.Close()
    End Sub

    ''' <summary>The firms the assessee is a partner in, one Ret_Firm row each.</summary>
    Public Sub ScheduleIF_Details(ByVal ds As DataSet)
        Dim rs As ADODB.Recordset = OpenRs("select * from Ret_Firm where code = ? order by Srno")
        If rs.RecordCount > 0 Then
            Dim share As Double = 0
            Dim capital As Double = 0
            While rs.EOF = False
                share = share + Fig(rs, "Fig_Share")
                capital = capital + Fig(rs, "Fig_Cap")
                rs.MoveNext()
            End While
            Dim sch As DataRow = NewSec(ds, "ScheduleIF")
            SetV(sch, "TotalProfitShareAmt", share)
            SetV(sch, "TotalFirmCapBalOn31Mar", capital)
            Dim firms As DataRow = AddRow(NewSub(AddRow(sch), "PartnerFirmDetails"))
            rs.MoveFirst()
            While rs.EOF = False
                Dim firm As DataRow = NewSub(firms, "PartnerFirm")
                SetV(firm, "FirmName", Txt(rs, "Name"))
                SetV(firm, "FirmPAN", Txt(rs, "PAN"))
                SetV(firm, "ProfitSharePercent", Txt(rs, "Share_Per"))
                AddRow(SetFigs(firm, rs, "ProfitShareAmt=Fig_Share", "FirmCapBalOn31Mar=Fig_Cap"))
                rs.MoveNext()
            End While
        End If
        rs.Close()
    End Sub

    ''' <summary>Business income as a partner: the remuneration and interest from the firms
    ''' (Ret_Firm) less the expenses claimed against them.</summary>
    Public Sub ScheduleBPA_Details(ByVal ds As DataSet)
        Dim rs As ADODB.Recordset = OpenRs("select * from Ret_Firm where code = ? order by Srno")
        If rs.RecordCount > 0 Then
            Dim income As Double = 0
            Dim expenses As Double = 0
            While rs.EOF = False
                income = income + Fig(rs, "Fig_Rem")
                expenses = expenses + Fig(rs, "Fig_Exp")
                rs.MoveNext()
            End While
            Dim bpa As DataRow = NewSec(ds, "ScheduleBPA")
            SetV(bpa, "RemunerationFromFirms", income)
            SetV(bpa, "ExpensesUs37", expenses)
            SetV(bpa, "NetIncomeFromFirms", income - expenses)
            AddRow(bpa)
        End If
        rs.Close()
    End Sub

    ''' <summary>Capital gains from the client's first Ret_CGain row. The rows are laid out as
    ''' frmITR3.edfunGeneral_ST and _LT take them apart by position: short term with its cost
    ''' (DeductSec48) and balance; long term with the assets without and with the proviso to
    ''' section 112, each with its own DeductSec48.</summary>
    Public Sub ScheduleCGFor23_Details(ByVal ds As DataSet)
        Dim rs As ADODB.Recordset = OpenRs("select * from Ret_CGain where code = ?")
        If rs.RecordCount > 0 Then
            Dim cg As DataRow = AddRow(SetFigs(NewSec(ds, "ScheduleCGFor23"), rs, "TotScheduleCGFor23=Fig_3400"))
            Dim st As DataRow = AddRow(SetFigs(NewSub(cg, "ShortTermCapGainFor23"), rs, "FullConsideration=Fig_607", "DeductionUs54=Fig_3250",
                "DeemedSTCG=Fig_3255", "STCGUs111A=Fig_617", "TotalSTCG=Fig_618"))
            AddRow(SetFigs(NewSub(st, "DeductSec48"), rs, "AquisitCost=Fig_609", "ImproveCost=Fig_610", "ExpOnTrans=Fig_611", "TotalDedn=Fig_612"))
            AddRow(SetFigs(NewSub(st, "BalanceCG"), rs, "BalanceCG_text=Fig_616"))
            Dim lt As DataRow = AddRow(SetFigs(NewSub(cg, "LongTermCapGain23"), rs, "FullConsideration=Fig_656", "TotalLTCG=Fig_3270",
                "DeemedLTCG=Fig_3385", "ExemptionUs54=Fig_3375", "LTCGAfterExemption=Fig_3380", "BalanceCG=Fig_666", "LossSec94=Fig_667", "CapGainAmt=Fig_668"))
            Dim noProviso As DataRow = AddRow(SetFigs(NewSub(lt, "OtherAssetNoProviso112"), rs, "FullConsideration=Fig_657"))
            AddRow(SetFigs(NewSub(noProviso, "DeductSec48"), rs, "AquisitCost=Fig_659", "ImproveCost=Fig_660", "ExpOnTrans=Fig_661", "TotalDedn=Fig_662"))
            Dim proviso As DataRow = AddRow(SetFigs(NewSub(lt, "OtherAssetProviso112"), rs, "FullConsideration=Fig_3355", "BalanceCG=Fig_3365",
                "LossSec94=Fig_3366", "CapGainAmt=Fig_3367"))
            AddRow(SetFigs(NewSub(proviso, "DeductSec48"), rs, "AquisitCost=Fig_3360", "ImproveCost=Fig_3361", "ExpOnTrans=Fig_3362", "TotalDedn=Fig_3363"))
            AddRow(SetFigs(NewSub(cg, "AccruOrRecOfCG"), rs, "Upto15Sep=Fig_Q1", "Upto15Dec=Fig_Q2", "Upto15Mar=Fig_Q3", "Upto31Mar=Fig_Q4"))
        End If
        rs.Close()
    End Sub

    Public Sub ScheduleOS_Details(ByVal ds As DataSet)
        If Section6(ds, "ScheduleOS") IsNot Nothing Then Exit Sub
        Dim rs As ADODB.Recordset = OpenRs("select * from Ret_Other where code = ?")
        If rs.RecordCount > 0 Then
            Dim os As DataRow = AddRow(SetFigs(NewSec(ds, "ScheduleOS"), rs, "WinLottRacePuzz=Fig_477", "TotOthSrcNoRaceHorse=Fig_478"))
            Dim other As DataRow = AddRow(SetFigs(NewSub(os, "IncOthThanOwnRaceHorse"), rs, "DividendGross=Fig_460", "InterestGross=Fig_461",
                "RentFromMachPlant=Fig_462", "Others=Fig_464", "TotalOSGross=Fig_470", "BalanceNoRaceHorse=Fig_473"))
            AddRow(SetFigs(NewSub(other, "Deductions"), rs, "Expenses=Fig_3010", "Depreciation=Fig_3015", "TotDeductions=Fig_3020"))
            AddRow(SetFigs(NewSub(os, "IncFromOwnHorse"), rs, "Receipts=Fig_474", "DeductSec57=Fig_475", "BalanceOwnRaceHorse=Fig_476"))
        End If
        rs.Close()
    End Sub

    ''' <summary>Set-off of the year's losses, one head a Ret_CurLoss group: salary (Fig_Sal_1-5),
    ''' then house property, business, short- and long-term gains and other sources (Fig_1_1 to
    ''' Fig_5_5).</summary>
    Public Sub ScheduleCYLA_Details(ByVal ds As DataSet)
        If Section6(ds, "ScheduleCYLA") IsNot Nothing Then Exit Sub
        Dim heads() As String = {"Salary", "HP", "BusProfExclSpecProf", "ShortTermCapGain", "LongTermCapGain", "OthSrcExclRaceHorse"}
        Dim rs As ADODB.Recordset = OpenRs("select * from Ret_CurLoss where code = ?")
        If rs.RecordCount > 0 Then
            Dim cyla As DataRow = AddRow(NewSec(ds, "ScheduleCYLA"))
            For h As Integer = 0 To 5
                Dim fld As String = IIf(h = 0, "Fig_Sal_", "Fig_" & h & "_")
                AddRow(SetFigs(NewSub(AddRow(NewSub(cyla, heads(h))), "IncCYLA"), rs, "IncOfCurYrUnderThatHead=" & fld & "1", "HPlossCurYrSetoff=" & fld & "2",
                    "BusLossSetoff=" & fld & "3", "OthSrcLossNoRaceHorseSetoff=" & fld & "4", "IncOfCurYrAfterSetOff=" & fld & "5"))
            Next
        End If
        rs.Close()
    End Sub

    ''' <summary>Set-off of earlier years' losses, one head a Ret_PrevLoss group (Fig_1_x house
    ''' property to Fig_5_x other sources: income, loss set off, income after it).</summary>
    Public Sub ScheduleBFLA_Details(ByVal ds As DataSet)
        If Section6(ds, "ScheduleBFLA", True) IsNot Nothing Then Exit Sub
        Dim heads() As String = {"HP", "BusProfExclSpecProf", "ShortTermCapGain", "LongTermCapGain", "OthSrcExclRaceHorse"}
        Dim rs As ADODB.Recordset = OpenRs("select * from Ret_PrevLoss where code = ?")
        If rs.RecordCount > 0 Then
            Dim bfla As DataRow = AddRow(SetFigs(NewSec(ds, "ScheduleBFLA"), rs, "TotalIncAfterBFLossSetoff=Fig_8735"))
            For h As Integer = 1 To 5
                AddRow(SetFigs(NewSub(AddRow(NewSub(bfla, heads(h - 1))), "IncCYLA"), rs, "IncOfCurYrUnderThatHead=Fig_" & h & "_1",
                    "BFlossPrevYrUndSameHeadSetoff=Fig_" & h & "_2", "IncOfCurYrAfterSetOffBFLosses=Fig_" & h & "_3"))
            Next
            AddRow(SetFigs(NewSub(bfla, "TotalBFLossSetOff"), rs, "TotBFLossSetoff=Fig_8730"))
        End If
        rs.Close()
    End Sub

    ''' <summary>The layout before 2008-09 holds the same losses carried forward.</summary>
    Public Sub ScheduleCFL_Details(ByVal ds As DataSet)
        ScheduleCFL_Details_2008(ds)
    End Sub

    ''' <summary>Losses carried forward, one block for each of the eight earlier years in Ret_CFLoss
    ''' that has an assessment year (Fig_1_y; Fig_2_y the filing date, Fig_3_y to Fig_9_y the
    ''' losses by head).</summary>
    Public Sub ScheduleCFL_Details_2008(ByVal ds As DataSet)
        Dim rs As ADODB.Recordset = OpenRs("select * from Ret_CFLoss where code = ?")
        If rs.RecordCount > 0 Then
            Dim cfl As DataRow = Nothing
            For y As Integer = 0 To 7
                If Fig(rs, "Fig_1_" & y) <> 0 Then
                    If cfl Is Nothing Then cfl = AddRow(NewSec(ds, "ScheduleCFL"))
                    Dim yr As DataRow = NewSub(cfl, "LossCFFromPrevYear")
                    SetV(yr, "AssessmentYear", Txt(rs, "Fig_1_" & y))
                    SetV(yr, "DateOfFiling", JalriviaDate(Txt(rs, "Fig_2_" & y)))
                    AddRow(SetFigs(yr, rs, "HPLossCF=Fig_3_" & y, "SpecBusLossCF=Fig_4_" & y, "OthBusLossCF=Fig_5_" & y, "BusDepreciationCF=Fig_6_" & y,
                        "Allowance354CF=Fig_7_" & y, "CapGainLossCF=Fig_8_" & y, "RaceHorseLossCF=Fig_9_" & y))
                End If
            Next
        End If
        rs.Close()
    End Sub

    ''' <summary>Chapter VI-A deductions from ret_Misc, the total being their sum.</summary>
    Public Sub ScheduleVIA_Details(ByVal ds As DataSet)
        If Section6(ds, "ScheduleVIA") IsNot Nothing Then Exit Sub
        Dim sections() As String = {"Section80C=Fig_235", "Section80CCC=Fig_236", "Section80CCDEmployeeOrSE=Fig_237", "Section80D=Fig_239",
            "Section80DD=Fig_240", "Section80DDB=Fig_242", "Section80E=Fig_243", "Section80G=Fig_248", "Section80GG=Fig_252", "Section80GGA=Fig_256",
            "Section80GGC=Fig_257", "Section80U=Fig_283", "Section80QQB=Fig_275"}
        Dim rs As ADODB.Recordset = OpenRs("select * from ret_Misc where code = ?")
        If rs.RecordCount > 0 Then
            Dim total As Double = 0
            For Each pair As String In sections
                total = total + Fig(rs, Split(pair, "=")(1))
            Next
            AddRow(SetV(SetFigs(NewSec(ds, "ScheduleVIA"), rs, sections), "TotalChapVIADeductions", total))
        End If
        rs.Close()
    End Sub

    ''' <summary>Income of spouse, minor child and others clubbed with the assessee's (ret_taxes
    ''' CLUB rows).</summary>
    Public Sub ScheduleSPI_Details(ByVal ds As DataSet)
        Dim rs As ADODB.Recordset = OpenRs("select * from ret_taxes where code = ? and D_TYPE='CLUB' order by Srno")
        If rs.RecordCount > 0 Then
            Dim spi As DataRow = AddRow(NewSec(ds, "ScheduleSPI"))
            While rs.EOF = False
                Dim person As DataRow = NewSub(spi, "SpouseOrMinor")
                SetV(person, "NameOfPerson", Txt(rs, "Name_Bank"))
                SetV(person, "Relationship", Txt(rs, "Add_Bank1"))
                SetV(person, "HeadOfInc", Txt(rs, "Add_Bank2"))
                AddRow(SetFigs(person, rs, "AmtIncluded=Bank_Amt"))
                rs.MoveNext()
            End While
        End If
        rs.Close()
    End Sub

    ''' <summary>Income taxed at special rates: ret_Misc's four section slots (Sec_n, Rate_n,
    ''' AmtIn_n, AmtTax_n) that name a section.</summary>
    Public Sub ScheduleSI_Details(ByVal ds As DataSet)
        If Section6(ds, "ScheduleSI") IsNot Nothing Then Exit Sub
        Dim rs As ADODB.Recordset = OpenRs("select * from ret_Misc where code = ?")
        If rs.RecordCount > 0 Then
            Dim si As DataRow = Nothing
            Dim tax As Double = 0
            For n As Integer = 1 To 4
                If Txt(rs, "Sec_" & n) <> "" Then tax = tax + Fig(rs, "AmtTax_" & n)
            Next
            For n As Integer = 1 To 4
                If Txt(rs, "Sec_" & n) <> "" Then
                    If si Is Nothing Then si = AddRow(SetV(NewSec(ds, "ScheduleSI"), "TotSplRateIncTax", tax))
                    AddRow(SetFigs(SetV(NewSub(si, "SplCodeRateTax"), "SecCode", Txt(rs, "Sec_" & n)), rs, "SplRatePercent=Rate_" & n,
                        "SplRateInc=AmtIn_" & n, "SplRateIncTax=AmtTax_" & n))
                End If
            Next
        End If
        rs.Close()
    End Sub

    Public Sub ScheduleEI_Details(ByVal ds As DataSet)
        If Section6(ds, "ScheduleEI") IsNot Nothing Then Exit Sub
        Dim rs As ADODB.Recordset = OpenRs("select * from ret_Misc where code = ?")
        If rs.RecordCount > 0 Then
            AddRow(SetFigs(NewSec(ds, "ScheduleEI"), rs, "InterestInc=Fig_5501", "DividendInc=Fig_5502", "LTCGWhereSTTPaid=Fig_5503",
                "NetAgriIncOrOthrIncRule7=Fig_5504", "Others=Fig_5505", "TotalExemptInc=Fig_5520"))
        End If
        rs.Close()
    End Sub

    ''' <summary>Advance and self-assessment tax challans (ret_taxes ADVTAX and SELFTAX rows).</summary>
    Public Sub ScheduleIT_Details(ByVal ds As DataSet)
        If ScheduleIT6(ds) Then Exit Sub
        Dim rs As ADODB.Recordset = OpenRs("select * from ret_taxes where code = ? and (D_TYPE='ADVTAX' or D_TYPE='SELFTAX') order by Srno")
        If rs.RecordCount > 0 Then
            Dim it As DataRow = AddRow(NewSec(ds, "ScheduleIT"))
            While rs.EOF = False
                Dim pay As DataRow = NewSub(it, "TaxPayment")
                SetV(pay, "BSRCode", Txt(rs, "BSR_Bank"))
                SetV(pay, "DateDep", JalriviaDate(Txt(rs, "Date_Dep")))
                SetV(pay, "SrlNoOfChaln", Txt(rs, "SNO_Chal"))
                AddRow(SetFigs(pay, rs, "Amt=Bank_Amt"))
                rs.MoveNext()
            End While
        End If
        rs.Close()
    End Sub

    ''' <summary>Annual information return transactions (ret_taxes AIR rows), for the years whose
    ''' schema holds the schedule.</summary>
    Public Sub ScheduleAIR_Details(ByVal ds As DataSet)
        Dim rs As ADODB.Recordset = OpenRs("select * from ret_taxes where code = ? and D_TYPE='AIR' order by Srno")
        If rs.RecordCount > 0 Then
            Dim air As DataRow = AddRow(NewSec(ds, "ScheduleAIR"))
            While rs.EOF = False
                AddRow(SetFigs(SetV(NewSub(air, "AIRInfo"), "CodeOfTransaction", Txt(rs, "Nat_Payment")), rs, "AmtOfTransaction=Bank_Amt"))
                rs.MoveNext()
            End While
        End If
        rs.Close()
    End Sub

    ''' <summary>Tax deducted from salary, one Ret_TaxDed row for each employer.</summary>
    Public Sub ScheduleTDS1_Details(ByVal ds As DataSet)
        Dim rs As ADODB.Recordset = OpenRs("select * from Ret_TaxDed where code = ? order by Rec")
        If rs.RecordCount > 0 Then
            Dim tds As DataRow = AddRow(NewSec(ds, "ScheduleTDS1"))
            While rs.EOF = False
                Dim sal As DataRow = AddRow(SetFigs(NewSub(tds, "TDSonSalary"), rs, "IncChrgSal=Fig_5", "TotalTDSSal=Fig_10"))
                Dim detl As DataRow = NewSub(sal, "EmployerOrDeductorOrCollectDetl")
                SetV(detl, "TAN", Txt(rs, "Fig_4"))
                SetV(detl, "EmployerOrDeductorOrCollecterName", Txt(rs, "Name"))
                AddRow(detl)
                rs.MoveNext()
            End While
        End If
        rs.Close()
    End Sub

    ''' <summary>Tax deducted from other income (ret_taxes TDS rows).</summary>
    Public Sub ScheduleTDS2_Details(ByVal ds As DataSet)
        If Section6(ds, "ScheduleTDS2") IsNot Nothing Then Exit Sub
        Dim rs As ADODB.Recordset = OpenRs("select * from ret_taxes where code = ? and D_TYPE='TDS' order by Srno")
        If rs.RecordCount > 0 Then
            Dim tds As DataRow = AddRow(NewSec(ds, "ScheduleTDS2"))
            While rs.EOF = False
                Dim oth As DataRow = AddRow(SetFigs(NewSub(tds, "TDSonOthThanSal"), rs, "TotTDSOnAmtPaid=Bank_Amt", "ClaimOutOfTotTDSOnAmtPaid=Last_Amt"))
                Dim detl As DataRow = NewSub(oth, "EmployerOrDeductorOrCollectDetl")
                SetV(detl, "TAN", Txt(rs, "tan"))
                SetV(detl, "EmployerOrDeductorOrCollecterName", Txt(rs, "Name_Bank"))
                AddRow(detl)
                rs.MoveNext()
            End While
        End If
        rs.Close()
    End Sub
End Class
