Imports System.IO
Imports System.Threading
Imports System.Xml
Imports NUnit.Framework

''' <summary>J9: the XML Generator (JALRIVIA2FXML) writes the Form 2F XML of the client named in itax.net,
''' from Data\mdatemp.mdb, answered from outside as a person would (Browse, the save dialog, Generate).</summary>
<TestFixture, Category("J9")>
Public Class J9_Form2F
    Private drive As String
    Private output As String
    Private p As Process

    <SetUp>
    Public Sub MakeData()
        drive = NewDir("j9")
        output = Path.Combine(drive, "form2f.xml")
        MakeDb(Path.Combine(Bin, "Data"), "mdatemp",
            "insert into ITS2f (Code,Name,PAN,Status,DOB,Add1,Fig_21,Fig_31,Fig_32,bank_code,bank_no,Bank_type,Bank) values " &
            "('C001','Ravi Kumar','ABCDE1234F','1','15/08/1965','Pune','250000','12875','11000','123456','00012345','1','State Bank')," &
            "('C002','Sita Devi','PQRSX9876Z','1','01/04/70','Kolkata','310000','18952','17000',NULL,'998877','2','Bank of India');" &
            "insert into ITS2f_1 (Code,Type_F,Fig_5501,Fig_3001,Fig_5030) values ('C001','TOTAL','1500','8000','45000'),('C002','TOTAL','2000','4000','65000');" &
            "insert into ITS2f_1 (Code,Type_F,Add1,Fig_307,Fig_312,Fig_313,Fig_2001) values " &
            "('C002','SAL','Govt Office','KOL W 5','CALG01234A','310000','17000'),('C001','SAL','Acme Ltd','PNE W 3','PNEA01234A','250000','11000');")
        File.WriteAllText(Path.Combine(Bin, "Drive.txt"), drive & vbLf)
        File.WriteAllText(Path.Combine(drive, "itax.net"), "C001" & vbLf & "C002" & vbLf)
    End Sub

    <TearDown>
    Public Sub StopProgram()
        If Not p.HasExited Then p.Kill()
    End Sub

    <Test>
    Public Sub WritesTheClientsForm2F()
        p = Start("JALRIVIA2FXML")
        Dim form = WaitWindow("XML Generator")
        SaveAs(output)
        ClickButton("Generate")
        AnswerMessage(form)
        Assert.AreEqual(0, WaitExit(p))

        Dim x As New XmlDocument
        x.Load(output)
        Dim f = x.SelectSingleNode("/formpatterns/formno2f")
        Assert.AreEqual("Sita Devi", f("name").InnerText)
        Assert.AreEqual("1970-04-01", f("dob").InnerText)
        Assert.AreEqual("310000", f("salaryincome").InnerText)
        Assert.AreEqual("17000", f("tds").InnerText)
        Assert.AreEqual("998877", f.SelectSingleNode("bankaccounts/bankaccount/accountnumber").InnerText)
        Assert.AreEqual("CALG01234A", f.SelectSingleNode("tdsdetails216/tdsdetail2/tan").InnerText)
        Assert.AreEqual("2000", f.SelectSingleNode("exemptincomes2f/interest").InnerText)
        Assert.AreEqual("65000", f.SelectSingleNode("cashflowstatement/netbalance").InnerText)
        Assert.IsFalse(File.Exists(output & "_Dup"))
    End Sub

    <Test>
    Public Sub WithoutItaxNetTellsAndStays()
        File.Delete(Path.Combine(drive, "itax.net"))
        p = Start("JALRIVIA2FXML")
        Dim form = WaitWindow("XML Generator")
        SaveAs(output)
        ClickButton("Generate")
        AnswerMessage(form)
        Thread.Sleep(1000)
        Assert.IsFalse(p.HasExited)
        Assert.IsFalse(File.Exists(output))
        ClickButton("Back")
        WaitExit(p)
    End Sub

    ' Browse, then the save dialog answered with the path.
    Private Shared Sub SaveAs(file As String)
        ClickButton("Browse")
        AnswerFileDialog("Save As", file)
    End Sub

    ' The message box (a second window with the program's title) answered with Return.
    Private Shared Sub AnswerMessage(form As String)
        For i = 1 To 200
            Dim box = Run("xdotool", "search --onlyvisible --name ""XML Generator""", check:=False).Split(ControlChars.Lf).
                Select(Function(w) w.Trim()).FirstOrDefault(Function(w) w <> "" AndAlso w <> form)
            If box IsNot Nothing Then
                Run("xdotool", "key --window " & box & " Return", check:=False)
                Return
            End If
            Thread.Sleep(300)
        Next
        Assert.Fail("no message")
    End Sub
End Class
