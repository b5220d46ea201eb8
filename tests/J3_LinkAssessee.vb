Imports System.IO
Imports NUnit.Framework

''' <summary>"Link Assessee" (frmAss): link iTax's assessee to Audit-Manager company 2, and its BAL import
''' of the U_AMLink totals (the capital account with the year's profit).</summary>
<TestFixture, Category("J3")>
Public Class J3_LinkAssessee
    <TearDown> Public Sub TearDown()
        Restore()
    End Sub

    <Test> Public Sub LinkAssesseeSavesTheLinkAndImports()
        Dim d = Prepare("J3", "BAL", linked:=False)
        Dim p = Start("iTaxLink")
        Click(WaitWindow("Link Assessee"), 10, 4)
        Click(WaitWindow("Audit Manager Assessee"), 65, 87)                        ' Beta Industries
        Click(WaitWindow("Save"), 10, 4)
        Press(WaitWindow("iTaxLink"), "Return")                                     ' the company code shown
        Assert.AreEqual(0, WaitExit(p))
        Assert.AreEqual("AMLNK|2|7|0.0|", Links(d))
        Assert.AreEqual("BAL|1.0|9000" & vbLf & "BAL|3.0|9000", Stored(d))
    End Sub
End Class
