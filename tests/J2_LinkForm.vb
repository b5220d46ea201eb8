Imports System.IO
Imports NUnit.Framework

''' <summary>frmBS (BAL and PL runs): link a vertical-form line to an iTax item with "&lt;=&gt;", save, show
''' the links of a line on double-click, delete one, and Import the amounts into JALRIVIAGeneral.</summary>
<TestFixture, Category("J2")>
Public Class J2_LinkForm
    <Test> Public Sub BalanceSheetLinksSaveShowDeleteAndImport()
        Dim d = Prepare("J2bal", "BAL")
        Dim p = Start("iTaxLink"), w = WaitWindow("Vertical Form")
        Click(w, 67, 86) : Click(w, 400, 63) : ClickTop("<=>")      ' Capital Account <=> Proprietor's capital
        Click(w, 67, 178) : Click(w, 400, 86) : ClickTop("<=>")     ' Current Assets (the same A_ID) <=> Sundry creditors
        Click(w, 67, 201) : Click(w, 400, 109) : ClickTop("<=>")    ' Cash in Hand <=> Cash-in-hand
        Click(w, 67, 247) : Click(w, 400, 155) : ClickTop("<=>")    ' Fixed Assets <=> Fixed assets
        ClickTop("Save")
        Dim others = "AMLNK|1|7|0.0|" & vbLf & "BSLNK|C7|Assets|5.0|1.0" & vbLf
        Assert.AreEqual(others & "BSLNK|C7|Assets|2.0|2.0" & vbLf & "BSLNK|C7|Liabilities|1.0|2.0" & vbLf & "BSLNK|C7|Assets|3.0|3.0", Links(d))
        Dim formBack = WaitWindow("^Back$")
        DoubleClick(w, 67, 178)
        ClickTop("Delete")
        Assert.AreEqual(others & "BSLNK|C7|Liabilities|1.0|2.0" & vbLf & "BSLNK|C7|Assets|3.0|3.0", Links(d))
        ClickTop("Back", skip:=formBack)                            ' the link panel's Back
        ClickTop("Import")
        Assert.AreEqual(0, WaitExit(p))
        ' the capital with the year's profit (12000 + 14000); the fixed assets' gross, depreciation and net block
        ' under items 6 to 8 (not the lines after Current Liabilities, also A_ID 1), nothing under 5
        Assert.AreEqual("NEWBAL|1.0|26000" & vbLf & "NEWBAL|3.0|25000" & vbLf & "NEWBAL|6.0|50000" & vbLf & "NEWBAL|7.0|5000" & vbLf & "NEWBAL|8.0|45000", Stored(d))
        StringAssert.DoesNotContain("Temp_Account", Query(Path.Combine(d, "am", "balancesheet.mdb"), ".tables"))
    End Sub

    <Test> Public Sub ProfitAndLossImportsTheGroupTotal()
        Dim d = Prepare("J2pl", "PL")
        Dim p = Start("iTaxLink"), w = WaitWindow("Vertical Form")
        Click(w, 67, 63) : Click(w, 400, 63) : ClickTop("<=>")      ' Revenue <=> Sales
        ClickTop("Save")
        ClickTop("Import")
        Assert.AreEqual(0, WaitExit(p))
        Assert.AreEqual("NEWPL|1.0|52000", Stored(d))
    End Sub
End Class
