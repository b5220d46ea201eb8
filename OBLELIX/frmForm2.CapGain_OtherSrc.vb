' Copies one client's capital-gain and other-sources figures from two database tables into tables
' of the shared DataSet ds, selecting rows whose code equals Glcode. FillSchedule3 reads
' Ret_CGain: on the first record it adds two capitalgain23 rows plus one parent row each to STCG
' and LTCG, then for every record adds one detail row to STCGI1I2I3 and LTCGI1I2I3 linked by fixed
' Ids 45 and 46. FillSchedule4 reads Ret_Other and adds one OtherSources_Income row per record.
' Both need the connection con open and ds already holding tables with these names and columns.
Imports ADODB
Imports System
Imports System.Data
Imports System.Math

Partial Public Class frmForm2
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Builds the capital-gain parent rows once, then one short-term and one long-term detail row
    ''' per Ret_CGain record.
    ''' </summary>
    Private Sub FillSchedule3()
        Dim rs As ADODB.Recordset
        Dim i As Integer
        rs = New ADODB.Recordset

        ' Apostrophes in Glcode are doubled so they stay inside the SQL string literal, and
        ' appending "" turns a Null code into an empty string before Trim.
        rs.Open("select * from Ret_CGain where code = '" & Replace(Trim(Glcode & ""), "'", "''") & "'", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim tblcapitalgain23 As DataTable
        tblcapitalgain23 = New DataTable
        ' The new DataTable from the line above is discarded; the variable now points at the table
        ' inside ds, so added rows go into ds itself.
        tblcapitalgain23 = ds.Tables("capitalgain23")

        Dim tblSTCG As DataTable
        tblSTCG = New DataTable
        tblSTCG = ds.Tables("STCG")
        Dim tblSTCGI1I2I3 As DataTable
        tblSTCGI1I2I3 = New DataTable
        tblSTCGI1I2I3 = ds.Tables("STCGI1I2I3")

        Dim tblLTCG As DataTable
        tblLTCG = New DataTable
        tblLTCG = ds.Tables("LTCG")

        Dim tblLTCGI1I2I3 As DataTable
        tblLTCGI1I2I3 = New DataTable
        tblLTCGI1I2I3 = ds.Tables("LTCGI1I2I3")

        Dim rowcapitalgain23 As DataRow
        Dim rowSTCG As DataRow
        Dim rowSTCGI1I2I3 As DataRow
        Dim rowLTCG As DataRow
        Dim rowLTCGI1I2I3 As DataRow

        ' With no matching records, no rows are added to any table and the recordset is just
        ' closed.
        If rs.RecordCount > 0 Then
            Do While Not rs.EOF
                ' i starts at 0 and is set to 1 after the first record, so this block runs for the
                ' first record only.
                If i = 0 Then
                    rowcapitalgain23 = tblcapitalgain23.NewRow()
                    ' Appending "" turns a Null field into "", which Val reads as 0; Val also
                    ' keeps only the leading number, so "1250abc" gives 1250.
                    rowcapitalgain23("totalltcg") = Val(rs.Fields("Fig_3390").Value & "")
                    rowcapitalgain23("income_capital_gain") = Val(rs.Fields("Fig_3400").Value & "")
                    rowcapitalgain23("capitalgain23_Id") = Val("3")
                    rowcapitalgain23("formno2_Id") = Val("67")
                    tblcapitalgain23.Rows.Add(rowcapitalgain23)

                    ' A second capitalgain23 row, Id 4, repeats the first record's totals; later
                    ' records never change either row.
                    rowcapitalgain23 = tblcapitalgain23.NewRow()
                    rowcapitalgain23("totalltcg") = Val(rs.Fields("Fig_3390").Value & "")
                    rowcapitalgain23("income_capital_gain") = Val(rs.Fields("Fig_3400").Value & "")
                    rowcapitalgain23("capitalgain23_Id") = Val("4")
                    rowcapitalgain23("formno2_Id") = Val("67")
                    tblcapitalgain23.Rows.Add(rowcapitalgain23)


                    ' STCG row 45 is tied to capitalgain23 row 3 and becomes the parent of every
                    ' short-term detail row below.
                    rowSTCG = tblSTCG.NewRow()
                    rowSTCG("STCG_Id") = Val("45")
                    rowSTCG("capitalgain23_Id") = Val("3")
                    tblSTCG.Rows.Add(rowSTCG)


                    rowLTCG = tblLTCG.NewRow()
                    rowLTCG("LTCG_Id") = Val("46")
                    rowLTCG("capitalgain23_Id") = Val("3")
                    tblLTCG.Rows.Add(rowLTCG)
                End If

                ' Runs for each record, including the first, so N records give N short-term and N
                ' long-term detail rows.
                rowSTCGI1I2I3 = tblSTCGI1I2I3.NewRow()
                rowSTCGI1I2I3("consideration") = Val(rs.Fields("Fig_607").Value & "")
                rowSTCGI1I2I3("acquisition_cost") = Val(rs.Fields("Fig_609").Value & "")
                rowSTCGI1I2I3("improvement_cost") = Val(rs.Fields("Fig_610").Value & "")
                rowSTCGI1I2I3("stcg_expenditure") = Val(rs.Fields("Fig_611").Value & "")
                rowSTCGI1I2I3("stcg_balance") = Val(rs.Fields("Fig_616").Value & "")
                rowSTCGI1I2I3("stcg_exemption") = Val(rs.Fields("Fig_3250").Value & "")
                rowSTCGI1I2I3("deemed_STCG") = Val(rs.Fields("Fig_3255").Value & "")
                rowSTCGI1I2I3("STCG_Id") = Val("45")
                tblSTCGI1I2I3.Rows.Add(rowSTCGI1I2I3)

                rowLTCGI1I2I3 = tblLTCGI1I2I3.NewRow()
                rowLTCGI1I2I3("consideration") = Val(rs.Fields("Fig_657").Value & "")
                rowLTCGI1I2I3("indexed_acquisition_cost") = Val(rs.Fields("Fig_659").Value & "")
                rowLTCGI1I2I3("indexed_improvement_cost") = Val(rs.Fields("Fig_660").Value & "")
                rowLTCGI1I2I3("ltcg_expenditure") = Val(rs.Fields("Fig_661").Value & "")
                rowLTCGI1I2I3("ltcg_balance") = Val(rs.Fields("Fig_666").Value & "")
                rowLTCGI1I2I3("consideration_Sec112") = Val(rs.Fields("Fig_3355").Value & "")
                rowLTCGI1I2I3("cost_exp_Sec112") = Val(rs.Fields("Fig_3360").Value & "")
                rowLTCGI1I2I3("ltcg_balance_Sec112") = Val(rs.Fields("Fig_3365").Value & "")
                rowLTCGI1I2I3("total_LTCG") = Val(rs.Fields("Fig_3270").Value & "")
                rowLTCGI1I2I3("ltcg_exemption") = Val(rs.Fields("Fig_3375").Value & "")
                rowLTCGI1I2I3("LTCG_after_exemption") = Val(rs.Fields("Fig_3380").Value & "")
                rowLTCGI1I2I3("deemed_LTCG") = Val(rs.Fields("Fig_3385").Value & "")
                ' Id 46 points each long-term detail row at the single LTCG row made for the first
                ' record.
                rowLTCGI1I2I3("LTCG_Id") = Val("46")
                tblLTCGI1I2I3.Rows.Add(rowLTCGI1I2I3)
                ' Advancing after the rows are added; without MoveNext the loop would never reach
                ' EOF.
                i = 1
                rs.MoveNext()
            Loop
        End If
        rs.Close()
    End Sub


    ''' <summary>
    ''' Adds one other-sources income row for each Ret_Other record matching Glcode.
    ''' </summary>
    Private Sub FillSchedule4()
        Dim rs As ADODB.Recordset
        rs = New ADODB.Recordset

        ' Quotes are escaped the same way as in FillSchedule3, so a code such as O'Neil becomes
        ' O''Neil in the query.
        rs.Open("select * from Ret_Other where code = '" & Replace(Trim(Glcode & ""), "'", "''") & "'", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim tblOtherSources_Income As DataTable
        tblOtherSources_Income = New DataTable
        ' As in FillSchedule3, the variable ends up referring to the table held in ds.
        tblOtherSources_Income = ds.Tables("OtherSources_Income")

        Dim rowOtherSources_Income As DataRow

        If rs.RecordCount > 0 Then
            Do While Not rs.EOF

                rowOtherSources_Income = tblOtherSources_Income.NewRow()
                rowOtherSources_Income("oth_dividends") = Val(rs.Fields("Fig_460").Value & "")
                rowOtherSources_Income("oth_interest") = Val(rs.Fields("Fig_461").Value & "")
                rowOtherSources_Income("oth_rent") = Val(rs.Fields("Fig_462").Value & "")
                rowOtherSources_Income("oth_other") = Val(rs.Fields("Fig_464").Value & "")
                rowOtherSources_Income("oth_total") = Val(rs.Fields("Fig_470").Value & "")
                rowOtherSources_Income("oth_expenses") = Val(rs.Fields("Fig_3010").Value & "")
                rowOtherSources_Income("oth_depreciation") = Val(rs.Fields("Fig_3015").Value & "")
                rowOtherSources_Income("total_ded_Sec57") = Val(rs.Fields("Fig_3020").Value & "")
                rowOtherSources_Income("oth_balance") = Val(rs.Fields("Fig_473").Value & "")
                rowOtherSources_Income("income_race_horses") = Val(rs.Fields("Fig_474").Value & "")
                rowOtherSources_Income("ded_race_horses") = Val(rs.Fields("Fig_475").Value & "")
                rowOtherSources_Income("bal_race_horses") = Val(rs.Fields("Fig_476").Value & "")
                rowOtherSources_Income("income_lottery") = Val(rs.Fields("Fig_477").Value & "")
                rowOtherSources_Income("income_other_sources") = Val(rs.Fields("Fig_499").Value & "")
                ' formno2_Id 67 is the same value given to the capitalgain23 rows, tying both
                ' schedules to one form row.
                rowOtherSources_Income("formno2_Id") = Val("67")

                tblOtherSources_Income.Rows.Add(rowOtherSources_Income)
                rs.MoveNext()
            Loop
        End If
        ' Closing here only happens after the query opened, since an Open failure leaves the
        ' method before this line.
        rs.Close()
    End Sub
End Class
