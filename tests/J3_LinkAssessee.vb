Imports System.IO
Imports NUnit.Framework

''' <summary>"Link Assessee" (frmAss): link iTax's assessee to Audit-Manager company 2, and its BAL import
''' of the U_AMLink totals (the capital account with the year's profit).</summary>
<TestFixture, Category("J3")>
Public Class J3_LinkAssessee
    <Test> Public Sub LinkAssesseeSavesTheLinkAndImports()
        Dim d = Prepare("J3", "BAL", linked:=False)
        Dim p = Start("iTaxLink")
        ClickTop("Link Assessee")
        Click(WaitWindow("Audit Manager Assessee"), 60, 84)                        ' Beta Industries
        ClickTop("Save")
        Assert.AreEqual(0, WaitExit(p))
        Assert.AreEqual("AMLNK|2|7|0.0|", Links(d))
        Assert.AreEqual("BAL|1.0|9000" & vbLf & "BAL|3.0|9000", Stored(d))
    End Sub

    <Test> Public Sub SaveKeepsTheLinkedCompanyAndAProfitAndLossRunEndsAfterItsImport()
        Dim d = Prepare("J3pl", "PL")
        Query(Path.Combine(d, "itax", "Company.mdb"), "UPDATE misc_items SET name1='2';")
        Query(Path.Combine(d, "am", "balancesheet.mdb"), "INSERT INTO U_fassets_IT(code,t_type,f_name,f_deprate,f_clbal) VALUES('2','I','Furniture',10,900);")
        Dim p = Start("iTaxLink")
        ClickTop("Link Assessee")
        WaitWindow("Audit Manager Assessee")
        ClickTop("Save")                                           ' Beta Industries, already linked
        Assert.AreEqual(0, WaitExit(p))
        Assert.AreEqual("AMLNK|2|7|0.0|", Links(d))
        Assert.AreEqual("IT|1.0|900" & vbLf & "IT|1.0|10" & vbLf & "IT|1.0|Furniture" & vbLf & "PL|1.0|3000" & vbLf & "PL|3.0|1000", Stored(d))
    End Sub
End Class
