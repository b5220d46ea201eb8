' Builds the depreciation schedule for the current Glcode from the Ret_Dep table and loads it into
' two tables of the form's shared dataset ds. One query returns per-group, per-rate sums of the
' text figure columns. Each record whose group is one of four known asset blocks becomes a detail
' row in "depreciation_allowable". A zeroed header row (Id 5) and a totals row (Id 6) are written
' to "depreciation_SCH3", framing the detail rows. The method depends on the shared connection
' con, the dataset ds and Glcode being set before it is called.
Imports adodb
Imports System.io
Partial Public Class frmForm2
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Walks the grouped recordset once. On the first record it adds the header row, on every
    ''' record it adds a detail row if the group is known, and on the last record it runs a second
    ''' query and adds the totals row.
    ''' </summary>
    Private Sub FillSchedule5()
        ' Counts records handled so far, matched or not; compared with noofrecords to detect the
        ' last record.
        Dim i As Integer
        ' j, k, l, m, n, o, p, q and t are running totals of t10, t11, t12, t4, t5, t6, t7, t8 and
        ' t9 over the matched records. r receives fig_8650 for the totals row.
        Dim j As Double
        Dim k As Double
        Dim l As Double
        Dim m As Double
        Dim n As Double
        Dim o As Double
        Dim p As Double
        Dim q As Double
        Dim r As Double
        Dim s As Double
        Dim t As Double
        Dim noofrecords As Integer
        Dim rst As New Recordset
        Dim sql As String
        Dim dtDepreciation As DataTable, dtDepreciation_allowable As DataTable
        Dim drDepreciation As DataRow, drDepreciation_allowable As DataRow
        ' Zero until the first record has been processed, so the header row is written exactly
        ' once.
        Dim first As Short
        ' Grouping by GRP and Rate gives one record per block and rate pair. Val turns the text
        ' figures into numbers before they are summed. Apostrophes in Glcode are doubled, so a
        ' code like AB'C becomes AB''C and stays inside the SQL literal. Appending "" turns a
        ' Nothing Glcode into an empty string.
        sql = "SELECT Ret_Dep.GRP, Ret_Dep.Rate, Sum(Val(Ret_Dep.Fig_4)) AS t4, " _
                         & "Sum(Val(Ret_Dep.Fig_5)) AS t5,Sum(Val(Ret_Dep.Fig_6)) AS t6, Sum(Val(Ret_Dep.Fig_7)) AS t7, " _
                         & "Sum(Val(Ret_Dep.Fig_8)) AS t8,Sum(Val(Ret_Dep.Fig_9)) AS t9, Sum(Val(Ret_Dep.Fig_10)) AS t10, " _
                         & "Sum(Val(Ret_Dep.Fig_11)) AS t11,Sum(Val(Ret_Dep.Fig_12)) AS t12 FROM Ret_Dep " _
                         & " where code = '" & Replace(Trim(Glcode & ""), "'", "''") & "'" _
                         & " GROUP BY Ret_Dep.GRP, Ret_Dep.Rate"
        ' Uses the form-level connection con; the recordset is closed at the end of the method.
        rst.Open(sql, con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ' The rows are added to the tables held in ds, not to the freshly created tables, so
        ' whatever reads ds later sees them.
        dtDepreciation = New DataTable
        dtDepreciation = ds.Tables("depreciation_SCH3")
        dtDepreciation_allowable = New DataTable
        dtDepreciation_allowable = ds.Tables("depreciation_allowable")
        ' If the query returns no records, neither the header row nor the totals row is added and
        ' both tables are left unchanged.
        If rst.RecordCount > 0 Then
            noofrecords = rst.RecordCount
            While rst.EOF = False
                ' On the first record only, a header row is added with all totals at zero,
                ' schedule Id 5 and form Id 67.
                If first = 0 Then
                    drDepreciation = dtDepreciation.NewRow
                    drDepreciation.Item("total_wdv_prev_yr") = Val("0")
                    drDepreciation.Item("total_add_1st_half") = Val("0")
                    drDepreciation.Item("total_sale_realisation") = Val("0")
                    drDepreciation.Item("total_amt_incl_1st_half") = Val("0")
                    drDepreciation.Item("total_add_2nd_half") = Val("0")
                    drDepreciation.Item("total_depreciate_1st_half") = Val("0")
                    drDepreciation.Item("total_depreciate_2nd_half") = Val("0")
                    drDepreciation.Item("total_initial_depreciation") = Val("0")
                    drDepreciation.Item("total_depreciation_amt") = Val("0")
                    drDepreciation.Item("total_value_of_asset") = Val("0")
                    drDepreciation.Item("depreciation_SCH3_Id") = Val("5")
                    drDepreciation.Item("formno2_Id") = Val("67")
                    dtDepreciation.Rows.Add(drDepreciation)
                End If
                ' The trimmed group name picks the block number: Buildings is 1, Furniture &
                ' Fittings is 2, Machinery & Plant is 3 and Intangible Assets is 4. The four
                ' branches differ only in that number.
                Select Case Trim(rst.Fields.Item("GRP").Value & "")
                    Case "Buildings"
                        ' Fields t4 to t12 are copied into the detail row in order, and the row is
                        ' tagged with schedule Id 5, the same as the header row.
                        drDepreciation_allowable = dtDepreciation_allowable.NewRow
                        drDepreciation_allowable.Item("block_of_asset") = Trim("1")
                        drDepreciation_allowable.Item("Rate") = Trim(rst.Fields.Item("rate").Value & "")
                        drDepreciation_allowable.Item("wdv_prev_yr") = Val(rst.Fields.Item("t4").Value & "")
                        drDepreciation_allowable.Item("add_1st_half") = Val(rst.Fields.Item("t5").Value & "")
                        drDepreciation_allowable.Item("sale_realisation") = Val(rst.Fields.Item("t6").Value & "")
                        drDepreciation_allowable.Item("amt_incl_1st_half") = Val(rst.Fields.Item("t7").Value & "")
                        drDepreciation_allowable.Item("add_2nd_half") = Val(rst.Fields.Item("t8").Value & "")
                        drDepreciation_allowable.Item("depreciate_amt_1st_half") = Val(rst.Fields.Item("t9").Value & "")
                        drDepreciation_allowable.Item("depreciate_amt_2nd_half") = Val(rst.Fields.Item("t10").Value & "")
                        drDepreciation_allowable.Item("initial_depreciation") = Val(rst.Fields.Item("t11").Value & "")
                        drDepreciation_allowable.Item("depreciation_amt") = Val(rst.Fields.Item("t12").Value & "")
                        drDepreciation_allowable.Item("depreciation_SCH3_Id") = Val("5")
                        ' Each figure is also added to its running total. For example, Buildings
                        ' with t4 = 1000 followed by Machinery & Plant with t4 = 500 leaves m at
                        ' 1500.
                        m = m + Val(rst.Fields.Item("t4").Value & "")
                        n = n + Val(rst.Fields.Item("t5").Value & "")
                        o = o + Val(rst.Fields.Item("t6").Value & "")
                        p = p + Val(rst.Fields.Item("t7").Value & "")
                        q = q + Val(rst.Fields.Item("t8").Value & "")
                        t = t + Val(rst.Fields.Item("t9").Value & "")
                        j = j + Val(rst.Fields.Item("t10").Value & "")
                        k = k + Val(rst.Fields.Item("t11").Value & "")
                        l = l + Val(rst.Fields.Item("t12").Value & "")
                        dtDepreciation_allowable.Rows.Add(drDepreciation_allowable)
                        i = i + 1
                    ' Same mapping as Buildings, with block number 2.
                    Case "Furniture & Fittings"
                        drDepreciation_allowable = dtDepreciation_allowable.NewRow
                        drDepreciation_allowable.Item("block_of_asset") = Trim("2")
                        drDepreciation_allowable.Item("Rate") = Trim(rst.Fields.Item("rate").Value & "")
                        drDepreciation_allowable.Item("wdv_prev_yr") = Val(rst.Fields.Item("t4").Value & "")
                        drDepreciation_allowable.Item("add_1st_half") = Val(rst.Fields.Item("t5").Value & "")
                        drDepreciation_allowable.Item("sale_realisation") = Val(rst.Fields.Item("t6").Value & "")
                        drDepreciation_allowable.Item("amt_incl_1st_half") = Val(rst.Fields.Item("t7").Value & "")
                        drDepreciation_allowable.Item("add_2nd_half") = Val(rst.Fields.Item("t8").Value & "")
                        drDepreciation_allowable.Item("depreciate_amt_1st_half") = Val(rst.Fields.Item("t9").Value & "")
                        drDepreciation_allowable.Item("depreciate_amt_2nd_half") = Val(rst.Fields.Item("t10").Value & "")
                        drDepreciation_allowable.Item("initial_depreciation") = Val(rst.Fields.Item("t11").Value & "")
                        drDepreciation_allowable.Item("depreciation_amt") = Val(rst.Fields.Item("t12").Value & "")
                        drDepreciation_allowable.Item("depreciation_SCH3_Id") = Val("5")
                        m = m + Val(rst.Fields.Item("t4").Value & "")
                        n = n + Val(rst.Fields.Item("t5").Value & "")
                        o = o + Val(rst.Fields.Item("t6").Value & "")
                        p = p + Val(rst.Fields.Item("t7").Value & "")
                        q = q + Val(rst.Fields.Item("t8").Value & "")
                        t = t + Val(rst.Fields.Item("t9").Value & "")
                        j = j + Val(rst.Fields.Item("t10").Value & "")
                        k = k + Val(rst.Fields.Item("t11").Value & "")
                        l = l + Val(rst.Fields.Item("t12").Value & "")
                        dtDepreciation_allowable.Rows.Add(drDepreciation_allowable)
                        i = i + 1
                    ' Same mapping as Buildings, with block number 3.
                    Case "Machinery & Plant"
                        drDepreciation_allowable = dtDepreciation_allowable.NewRow
                        drDepreciation_allowable.Item("block_of_asset") = Trim("3")
                        drDepreciation_allowable.Item("Rate") = Trim(rst.Fields.Item("rate").Value & "")
                        drDepreciation_allowable.Item("wdv_prev_yr") = Val(rst.Fields.Item("t4").Value & "")
                        drDepreciation_allowable.Item("add_1st_half") = Val(rst.Fields.Item("t5").Value & "")
                        drDepreciation_allowable.Item("sale_realisation") = Val(rst.Fields.Item("t6").Value & "")
                        drDepreciation_allowable.Item("amt_incl_1st_half") = Val(rst.Fields.Item("t7").Value & "")
                        drDepreciation_allowable.Item("add_2nd_half") = Val(rst.Fields.Item("t8").Value & "")
                        drDepreciation_allowable.Item("depreciate_amt_1st_half") = Val(rst.Fields.Item("t9").Value & "")
                        drDepreciation_allowable.Item("depreciate_amt_2nd_half") = Val(rst.Fields.Item("t10").Value & "")
                        drDepreciation_allowable.Item("initial_depreciation") = Val(rst.Fields.Item("t11").Value & "")
                        drDepreciation_allowable.Item("depreciation_amt") = Val(rst.Fields.Item("t12").Value & "")
                        drDepreciation_allowable.Item("depreciation_SCH3_Id") = Val("5")
                        m = m + Val(rst.Fields.Item("t4").Value & "")
                        n = n + Val(rst.Fields.Item("t5").Value & "")
                        o = o + Val(rst.Fields.Item("t6").Value & "")
                        p = p + Val(rst.Fields.Item("t7").Value & "")
                        q = q + Val(rst.Fields.Item("t8").Value & "")
                        t = t + Val(rst.Fields.Item("t9").Value & "")
                        j = j + Val(rst.Fields.Item("t10").Value & "")
                        k = k + Val(rst.Fields.Item("t11").Value & "")
                        l = l + Val(rst.Fields.Item("t12").Value & "")
                        dtDepreciation_allowable.Rows.Add(drDepreciation_allowable)
                        i = i + 1

                    ' Same mapping as Buildings, with block number 4.
                    Case "Intangible Assets"
                        drDepreciation_allowable = dtDepreciation_allowable.NewRow
                        drDepreciation_allowable.Item("block_of_asset") = Trim("4")
                        drDepreciation_allowable.Item("Rate") = Trim(rst.Fields.Item("rate").Value & "")
                        drDepreciation_allowable.Item("wdv_prev_yr") = Val(rst.Fields.Item("t4").Value & "")
                        drDepreciation_allowable.Item("add_1st_half") = Val(rst.Fields.Item("t5").Value & "")
                        drDepreciation_allowable.Item("sale_realisation") = Val(rst.Fields.Item("t6").Value & "")
                        drDepreciation_allowable.Item("amt_incl_1st_half") = Val(rst.Fields.Item("t7").Value & "")
                        drDepreciation_allowable.Item("add_2nd_half") = Val(rst.Fields.Item("t8").Value & "")
                        drDepreciation_allowable.Item("depreciate_amt_1st_half") = Val(rst.Fields.Item("t9").Value & "")
                        drDepreciation_allowable.Item("depreciate_amt_2nd_half") = Val(rst.Fields.Item("t10").Value & "")
                        drDepreciation_allowable.Item("initial_depreciation") = Val(rst.Fields.Item("t11").Value & "")
                        drDepreciation_allowable.Item("depreciation_amt") = Val(rst.Fields.Item("t12").Value & "")
                        drDepreciation_allowable.Item("depreciation_SCH3_Id") = Val("5")
                        m = m + Val(rst.Fields.Item("t4").Value & "")
                        n = n + Val(rst.Fields.Item("t5").Value & "")
                        o = o + Val(rst.Fields.Item("t6").Value & "")
                        p = p + Val(rst.Fields.Item("t7").Value & "")
                        q = q + Val(rst.Fields.Item("t8").Value & "")
                        t = t + Val(rst.Fields.Item("t9").Value & "")
                        j = j + Val(rst.Fields.Item("t10").Value & "")
                        k = k + Val(rst.Fields.Item("t11").Value & "")
                        l = l + Val(rst.Fields.Item("t12").Value & "")
                        dtDepreciation_allowable.Rows.Add(drDepreciation_allowable)
                        i = i + 1
                    ' An unrecognised group adds no row and nothing to the totals. It is still
                    ' counted so that the last-record test below still fires.
                    Case Else
                        i = i + 1
                End Select
                ' i counts every record, whether or not its GRP matched one of the four blocks. It
                ' reaches noofrecords on the last record, where the totals row with Id 6 is added.
                If noofrecords = i And i > 0 Then
                    ' Clears first so the totals block below can run even though the header was
                    ' written earlier. With a single record, first is already 0 here.
                    first = 0
                End If
                ' True only on the last record. With two records, i is 1 after the first and 2
                ' after the second, which equals noofrecords.
                If first = 0 And noofrecords = i Then
                    Dim rst1 As ADODB.Recordset
                    rst1 = New ADODB.Recordset
                    ' A second, ungrouped query on the same code reads the two asset-value
                    ' figures. If several rows match, only the first returned row is used.
                    rst1.Open("select fig_8650,fig_8660 from ret_dep where code='" & Replace(Trim(Glcode), "'", "''") _
                              & "'", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

                    ' When no row matches, r and s keep their earlier values, which are 0 because
                    ' this block runs only once per call.
                    If rst1.RecordCount > 0 Then
                        r = Val(rst1.Fields.Item("fig_8650").Value & "")
                        s = Val(rst1.Fields.Item("fig_8660").Value & "")
                    End If
                    rst1.Close()
                    ' The totals row carries the running sums of the matched detail rows and is
                    ' tagged with schedule Id 6 and form Id 67.
                    drDepreciation = dtDepreciation.NewRow
                    drDepreciation.Item("total_wdv_prev_yr") = Val(m)
                    drDepreciation.Item("total_add_1st_half") = Val(n)
                    drDepreciation.Item("total_sale_realisation") = Val(o)
                    drDepreciation.Item("total_amt_incl_1st_half") = Val(p)
                    drDepreciation.Item("total_add_2nd_half") = Val(q)
                    drDepreciation.Item("total_depreciate_1st_half") = Val(t)
                    drDepreciation.Item("total_depreciate_2nd_half") = Val(j)
                    drDepreciation.Item("total_initial_depreciation") = Val(k)
                    drDepreciation.Item("total_depreciation_amt") = Val(l)
                    ' This total is taken from fig_8650 rather than summed from the detail rows.
                    drDepreciation.Item("total_value_of_asset") = Val(r)
                    drDepreciation.Item("depreciation_SCH3_Id") = Val("6")
                    drDepreciation.Item("formno2_Id") = Val("67")
                    dtDepreciation.Rows.Add(drDepreciation)
                End If
                ' From here on, no further header rows are added for the remaining records.
                first = 1
                rst.MoveNext()
            End While
        End If
        ' Closes the grouped recordset; rst1 was already closed inside the loop.
        rst.Close()

    End Sub
End Class
