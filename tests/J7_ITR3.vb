Imports System.IO
Imports System.Xml
Imports NUnit.Framework

''' <summary>J7: the ITR-3 generator writes the current client's return XML for 2011-12 from
''' JALRIVIATempN.mdb, records its name in Table1 and ends.</summary>
<TestFixture, Category("J7")>
Public Class J7_ITR3
    Const Client As String =
        "insert into ret_1 (code,Ass_name,PAN,DOB,Sex,Status,Add1,Add4,State_Code,Pin,eMail,WARD,R_Sec,ASSYR,Father_Name,Bank_No,BAnk_ECS) values " &
        "('CL0000042','Ravi Kumar Shah','ABCPS1234K','15/08/1970','M',1,'12 MG Road','Pune','19','411005','ravi@example.in','Ward 3(1)',139,'2011-12','Kumar Shah','00112233445',1);" &
        "insert into ret_Comp (code,Fig_701,Fig_702,Fig_703,Fig_705,Fig_744,Fig_747,Fig_760,Fig_832,Fig_862,Fig_870,Fig_888) values " &
        "('CL0000042',910000,84000,150000,60000,1249000,100000,1149000,171186,60000,101186,10000);" &
        "insert into Ret_Sal (code,Name,PAN,Add1,Fig_201,Fig_220) values ('CL0000042','Deccan Tools Ltd','AAACD1111E','Bhosari',600000,590000)," &
        "('CL0000042','Sahyadri Traders','','FC Road',320000,320000);" &
        "insert into Ret_House (code,Fig_347,Add_H1,Q2_H1,Fig_3_H1,Fig_9_H1) values ('CL0000042',84000,'Flat 7 Kothrud',12,132000,84000);" &
        "insert into Ret_Firm (code,Srno,Name,PAN,Share_Per,Fig_Share,Fig_Rem,Fig_Exp) values ('CL0000042',1,'Shah and Partners','AAFFS2222G','25',45000,160000,10000);" &
        "insert into Ret_CGain (code,Fig_607,Fig_609,Fig_616,Fig_657,Fig_659,Fig_666,Fig_3400) values ('CL0000042',130000,95000,35000,400000,330000,70000,105000);" &
        "insert into ret_Misc (code,Fig_235,Fig_239,Sec_1,AmtTax_1,Sec_2,AmtTax_2) values ('CL0000042',85000,15000,'111A',6000,'112',10000);" &
        "insert into ret_taxes (code,D_TYPE,Srno,BSR_Bank,Date_Dep,SNO_Chal,Bank_Amt,Name_Bank,tan,Last_Amt,Notes) values " &
        "('CL0000042','ADVTAX',1,'0510308','15/09/2010','00123',60000,'','',0,'')," &
        "('CL0000042','TDS',2,'','',''  ,1500,'State Bank of India','PNES12345A',1500,'')," &
        "('CL0000042','NOTES',3,'','','',0,'','',0,'Figures as per Form 16 -- signed');" &
        "insert into Ret_TaxDed (code,Rec,Name,Fig_4,Fig_5,Fig_10) values ('CL0000042',1,'Deccan Tools Ltd','PNED11111A',590000,70000)," &
        "('CL0000042',2,'Sahyadri Traders','PNES22222B',320000,29686);"

    <Test>
    Public Sub GenerateWritesTheClientsReturnAndRecordsIt()
        Dim dir = NewDir("J7")
        Dim db = MakeDb(Path.Combine(Bin, "Data"), "JALRIVIATempN", Client)
        File.WriteAllText(Path.Combine(Bin, "Drive.txt"), dir & vbLf)
        File.WriteAllText(Path.Combine(dir, "itax.net"), "CL0000042" & vbLf)
        File.WriteAllText(Path.Combine(Bin, "Settings.ini"), "[DBTYPE]" & vbLf & "XML=" & Path.Combine(dir, "xml") & vbLf)
        Dim xml = Path.Combine(dir, "xml", "0000042", "ABCPS1234K_ITR3.xml")
        Dim p = Start("ITR3")
        Try
            WaitWindow("^ITR-3$")
            ClickButton("Generate")                             ' with no path: the code's message
            Answer("^XML Generator :- ITR-3$")
            Assert.IsFalse(p.HasExited)

            ClickButton("Browse")                               ' keep the proposed PAN file name
            Answer("^Save$")
            ClickButton("Generate")
            Answer("^XML Generator :- ITR-3$")
            Assert.AreEqual(0, WaitExit(p))
        Finally
            If Not p.HasExited Then p.Kill()
            File.Delete(Path.Combine(Bin, "Settings.ini"))      ' ITR-6 would propose its file under this folder
        End Try

        Dim doc As New XmlDocument
        doc.Load(xml)                                           ' well-formed
        Assert.AreEqual("ITRETURN:ITR", doc.DocumentElement.Name)
        Dim text = File.ReadAllText(xml)
        ' The client's figures, in the return's order.
        Dim inOrder() As String = {"<ITRForm:AssessmentYear>2011<", "<ITRForm:SurNameOrOrgName>Shah<", "<ITRForm:PAN>ABCPS1234K<",
            "<ITRForm:DOB>1970-08-15<", "</ITRForm:PartA_GEN1>", "<ITRForm:Salaries>910000<", "<ITRForm:TotProfBusGain>150000<",
            "<ITRForm:LongTerm>60000<", "<ITRForm:GrossTotalIncome>1249000<", "<ITRForm:GrossTaxLiability>171186<",
            "<ITRForm:TDS>101186<", "<ITRForm:BankAccountNumber>00112233445<", "<ITRForm:Place>Pune<", "Deccan Tools Ltd",
            "Sahyadri Traders", "<ITRForm:TotIncUnderHeadSalaries>910000<", "<ITRForm:AddrDetail>Flat 7 Kothrud<", "<ITRForm:IncomeOfHP>84000<",
            "<ITRForm:FirmName>Shah and Partners<", "<ITRForm:NetIncomeFromFirms>150000<", "<ITRForm:BalanceCG>35000<",
            "<ITRForm:AquisitCostIndexed>330000<", "<ITRForm:TotScheduleCGFor23>105000<", "<ITRForm:Section80C>85000<",
            "<ITRForm:TotalChapVIADeductions>100000<", "<ITRForm:SecCode>111A<", "<ITRForm:SecCode>112<",
            "<ITRForm:TotSplRateIncTax>16000<", "<ITRForm:DateDep>2010-09-15<", "<ITRForm:TAN>PNED11111A<",
            "<ITRForm:TotalTDSSal>29686<", "<ITRForm:TAN>PNES12345A<", "</ITRETURN:ITR>", "Notes: Figures as per Form 16"}
        Dim last = -1
        For Each s In inOrder
            Dim at = text.IndexOf(s, last + 1)
            Assert.Greater(at, last, s & " missing or out of order" & vbLf & text)
            last = at
        Next
        Assert.AreEqual("CL0000042|" & xml, Query(db, "select code, filename from Table1"))
    End Sub

    ''' <summary>Presses Return in a MsgBox or file dialog; it is gone before the key is let go.</summary>
    Private Sub Answer(title As String)
        Dim d = WaitWindow(title)
        Threading.Thread.Sleep(500)
        Run("xdotool", "key --window " & d & " Return", check:=False)
        Threading.Thread.Sleep(1000)
    End Sub
End Class
