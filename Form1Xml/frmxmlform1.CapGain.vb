' Copies capital-gains figures for the current code from the Ret_CGain table into tables of the
' shared DataSet ds, reading through the ADODB connection con. FillSchedule2 runs one
' parameterized query and walks its rows. On the first record only, it adds two capitalgain
' summary rows plus one STCG and one LTCG parent row. Every record then adds one short-term and
' one long-term detail row. The rows are tied together only by the fixed ids 2, 3, 45 and 46.
Imports System.Data.SqlClient
Imports System.Data
Imports System.Math
Imports System.Xml.XPath
Imports System.Xml.Xsl
Imports System.Xml.Serialization
Partial Public Class frmxmlform1
    Inherits System.Windows.Forms.Form

#Region "Schedule capgain"
    ''' <summary>
    ''' Only appends rows and never clears the target tables, so calling it twice leaves two copies
    ''' of every row.
    ''' </summary>
    Private Sub FillSchedule2()
        Dim intFlag As Integer
        Dim questionOther As New ADODB.Recordset
        Dim cmdCode As New ADODB.Command
        cmdCode.ActiveConnection = con
        cmdCode.CommandText = "select * from Ret_CGain where code = ?"
        ' Appending an empty string before Trim keeps Trim from receiving Nothing. The value is
        ' sent as a varchar parameter of up to 255 characters rather than spliced into the SQL
        ' text.
        cmdCode.Parameters.Append(cmdCode.CreateParameter("code", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 255, Trim(Glcode & "")))
        ' A static cursor makes RecordCount report the real number of rows, where a forward-only
        ' cursor could report -1.
        questionOther.Open(cmdCode, , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        Dim dtcapitalgain As New DataTable
        ' The new table object is discarded and replaced by the DataSet's own table, so every row
        ' added below lands directly in ds.
        dtcapitalgain = ds.Tables("capitalgain")
        Dim dtSTCG As New DataTable
        dtSTCG = ds.Tables("STCG")
        Dim dtSTCGI1I2I3 As New DataTable
        dtSTCGI1I2I3 = ds.Tables("STCGI1I2I3")
        Dim dtLTCG As New DataTable
        dtLTCG = ds.Tables("LTCG")
        Dim dtLTCGI1I2I3 As New DataTable
        dtLTCGI1I2I3 = ds.Tables("LTCGI1I2I3")

        Dim drcapitalgain As System.Data.DataRow
        Dim drSTCG As System.Data.DataRow
        Dim drSTCGI1I2I3 As System.Data.DataRow
        Dim drLTCG As System.Data.DataRow
        Dim drLTCGI1I2I3 As System.Data.DataRow

        ' When nothing matches, no rows are added and the recordset is just closed.
        If questionOther.RecordCount > 0 Then
            Do While Not questionOther.EOF
                ' intFlag starts at 0 and is set to 1 after the first record, so this block runs
                ' exactly once.
                If intFlag = 0 Then
                    drcapitalgain = dtcapitalgain.NewRow
                    ' Val reads only the leading number of the text, so "12a" gives 12 and a Null
                    ' field gives 0.
                    drcapitalgain.Item("totalltcg") = Val(questionOther.Fields("Fig_3390").Value & "")
                    drcapitalgain.Item("income_capital_gain") = Val(questionOther.Fields("Fig_3400").Value & "")
                    drcapitalgain.Item("capitalgain_Id") = Val("2")
                    drcapitalgain.Item("formno1_Id") = Val("67")
                    dtcapitalgain.Rows.Add(drcapitalgain)
                    ' The second summary row repeats the first record's totals and differs only in
                    ' carrying id 3.
                    drcapitalgain = dtcapitalgain.NewRow
                    drcapitalgain.Item("totalltcg") = Val(questionOther.Fields("Fig_3390").Value & "")
                    drcapitalgain.Item("income_capital_gain") = Val(questionOther.Fields("Fig_3400").Value & "")
                    drcapitalgain.Item("capitalgain_Id") = Val("3")
                    drcapitalgain.Item("formno1_Id") = Val("67")
                    dtcapitalgain.Rows.Add(drcapitalgain)
                    ' Both parent rows point at capitalgain id 2, not at the row with id 3.
                    drSTCG = dtSTCG.NewRow
                    drSTCG.Item("STCG_Id") = Val("45")
                    drSTCG.Item("capitalgain_Id") = Val("2")
                    dtSTCG.Rows.Add(drSTCG)
                    drLTCG = dtLTCG.NewRow
                    drLTCG.Item("LTCG_Id") = Val("46")
                    drLTCG.Item("capitalgain_Id") = Val("2")
                    dtLTCG.Rows.Add(drLTCG)
                End If

                ' Each record yields one short-term row under STCG_Id 45, whatever the record
                ' holds.
                drSTCGI1I2I3 = dtSTCGI1I2I3.NewRow
                drSTCGI1I2I3.Item("consideration") = Val(questionOther.Fields("Fig_607").Value & "")
                drSTCGI1I2I3.Item("acquisition_cost") = Val(questionOther.Fields("Fig_609").Value & "")
                drSTCGI1I2I3.Item("improvement_cost") = Val(questionOther.Fields("Fig_610").Value & "")
                drSTCGI1I2I3.Item("stcg_expenditure") = Val(questionOther.Fields("Fig_611").Value & "")
                drSTCGI1I2I3.Item("stcg_balance") = Val(questionOther.Fields("Fig_616").Value & "")
                drSTCGI1I2I3.Item("stcg_exemption") = Val(questionOther.Fields("Fig_3250").Value & "")
                drSTCGI1I2I3.Item("deemed_STCG") = Val(questionOther.Fields("Fig_3255").Value & "")
                drSTCGI1I2I3.Item("STCG_Id") = Val("45")
                dtSTCGI1I2I3.Rows.Add(drSTCGI1I2I3)

                ' The long-term row takes its Sec112 figures from the same record and sits under
                ' LTCG_Id 46.
                drLTCGI1I2I3 = dtLTCGI1I2I3.NewRow
                drLTCGI1I2I3.Item("consideration") = Val(questionOther.Fields("Fig_657").Value & "")
                drLTCGI1I2I3.Item("indexed_acquisition_cost") = Val(questionOther.Fields("Fig_659").Value & "")
                drLTCGI1I2I3.Item("indexed_improvement_cost") = Val(questionOther.Fields("Fig_660").Value & "")
                drLTCGI1I2I3.Item("ltcg_expenditure") = Val(questionOther.Fields("Fig_661").Value & "")
                drLTCGI1I2I3.Item("ltcg_balance") = Val(questionOther.Fields("Fig_666").Value & "")
                drLTCGI1I2I3.Item("consideration_Sec112") = Val(questionOther.Fields("Fig_3355").Value & "")
                drLTCGI1I2I3.Item("cost_exp_Sec112") = Val(questionOther.Fields("Fig_3360").Value & "")
                drLTCGI1I2I3.Item("ltcg_balance_Sec112") = Val(questionOther.Fields("Fig_3365").Value & "")
                drLTCGI1I2I3.Item("total_LTCG") = Val(questionOther.Fields("Fig_3270").Value & "")
                drLTCGI1I2I3.Item("ltcg_exemption") = Val(questionOther.Fields("Fig_3375").Value & "")
                drLTCGI1I2I3.Item("LTCG_after_exemption") = Val(questionOther.Fields("Fig_3380").Value & "")
                drLTCGI1I2I3.Item("deemed_LTCG") = Val(questionOther.Fields("Fig_3385").Value & "")
                drLTCGI1I2I3.Item("LTCG_Id") = Val("46")
                dtLTCGI1I2I3.Rows.Add(drLTCGI1I2I3)
                intFlag = 1
                questionOther.MoveNext()
            Loop
        End If
        ' Closing releases the cursor while leaving the shared connection open.
        questionOther.Close()

    End Sub

#End Region


End Class
