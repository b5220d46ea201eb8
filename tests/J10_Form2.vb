Imports System.IO
Imports System.Xml
Imports NUnit.Framework

''' <summary>J10: the Form 2 generator writes one client's return as Form 2 XML (Browse, Generate).</summary>
<TestFixture, Category("J10")>
Public Class J10_Form2
    ' Client C010 with most schedules, and C011 with no tax audit and no FBT; each run must leave the other out.
    Const Data As String =
        "INSERT INTO ret_1 (code,Ass_name,PAN,DOB,Add1,Status,R_Sec,Ori_Rev,Bank_No,Bank_Type,Bank_ECS,Bank) VALUES " &
        "('C010','Ravi Kumar','ABCPK1234F','05/03/68','12 MG Road','1','139','1','00123456','SAVING','1','State Bank')," &
        "('C011','Other Person','ZZZPZ9999Z','01/01/70','x','1','139','1','999','SAVING','1','Other Bank');" &
        "INSERT INTO Ret_eRET (code,C_TYPE,Txt1,Txt2,Txt3,Txt4) VALUES ('C010','GEN','PNE','W','3','1');" &
        "INSERT INTO Ret_eRET (code,C_TYPE,Txt2,Txt3,Txt7) VALUES ('C010','VALLAVEX_C2','Rice','4','885'),('C010','VALLAVEX_C2','Wheat','4','1490');" &
        "INSERT INTO ret_Comp (code,Fig_701,Fig_703,Fig_744,Fig_896) VALUES ('C010',250000,480000,742000,1500),('C011',1,1,1,1);" &
        "INSERT INTO ret_BS (code,Fig_9001,Fig_9390) VALUES ('C010',500000,120000);" &
        "INSERT INTO Ret_TaxAudit (code,Fig_9515,Fig_9795,Fig_9800) VALUES ('C010',1,777,12.5);" &
        "INSERT INTO Ret_Sal (code,Name,Fig_201,Fig_220) VALUES ('C010','Acme Ltd',300000,250000),('C011','Beta',1,1);" &
        "INSERT INTO Ret_CGain (code,Fig_3390,Fig_3400,Fig_607,Fig_657) VALUES ('C010',9000,15000,20000,30000);" &
        "INSERT INTO Ret_Dep (code,GRP,Rate,Fig_4,Fig_12,Fig_8650) VALUES ('C010','Buildings',10,100000,10000,90000)," &
        "('C010','Machinery & Plant',15,20000,3000,NULL),('C010','Land',0,5000,0,NULL);" &
        "INSERT INTO ret_taxes (code,D_Type,Srno,Name_Bank,Bank_Amt,Date_Dep,BSR_Bank,SNO_Chal) VALUES " &
        "('C010','ADVTAX',1,'SBI',10000,'15/09/2005','0001234','11');" &
        "INSERT INTO Ret_TaxDed (code,Rec,Add1,Fig_3,Fig_4,Fig_5,Fig_10) VALUES ('C010',1,'Acme Ltd','W1','PNEA11111A',300000,25000);"

    ''' <summary>Runs the generator for the client that itax.net names (Browse, Generate) and loads its XML.</summary>
    Private Function Generate(client As String) As XmlDocument
        Dim dir = NewDir("j10")
        File.WriteAllText(Path.Combine(dir, "itax.net"), "C000" & vbLf & client & vbLf)   ' the last line is the client
        File.WriteAllText(Path.Combine(Bin, "Drive.txt"), dir)
        MakeDb(Path.Combine(Bin, "Data"), "JALRIVIATempN", Data)
        Dim xml = Path.Combine(dir, "form2.xml")
        Dim p = Start("OBLELIX")
        Try
            WaitWindow("Xml Generator: Form 2")
            ClickButton("Browse") : AnswerFileDialog("Save", xml)
            ClickButton("Generate")
            ' "XMl File has been created at ...": OK ends the program (End) before the key is let go.
            Run("xdotool", "key --window " & WaitWindow("^XML Generator$") & " Return", check:=False)
            Assert.AreEqual(0, WaitExit(p))
        Finally
            If Not p.HasExited Then p.Kill()
        End Try
        Assert.False(File.Exists(xml & "_Dup"))
        Dim doc As New XmlDocument
        doc.Load(xml)                                             ' well-formed after all the text passes
        Return doc
    End Function

    <Test>
    Public Sub BrowseAndGenerateWriteTheClientsForm2()
        Dim doc = Generate("C010")
        Dim f = doc.SelectSingleNode("/formpatterns/formno2")
        Dim v = Function(x As String) f.SelectSingleNode(x).InnerText
        Assert.AreEqual("Ravi Kumar", v("name"))
        Assert.AreEqual("1968-03-05", v("dob"))
        Assert.AreEqual("PNE", v("area_cd"))
        Assert.AreEqual("250000", v("salaryincome"))
        Assert.AreEqual("1500", v("refund"))
        Assert.AreEqual("500000", v("balance_sheet/capital_sharehldr_fund"))
        Assert.AreEqual("777", v("other_info/othinfo_incomeexpend_amt"))
        Assert.AreEqual("12.5", v("other_info/othinfo_gross_turnover_perct"))
        Assert.AreEqual({"885", "1490"}, f.SelectNodes("other_info/principalitemdet/principalitem_trading/netstock").Cast(Of XmlNode).Select(Function(n) n.InnerText))
        Assert.AreEqual("300000", v("Salaries/Salary"))
        ' Header pairs merged by RemoveRows_Xml: the details, then the totals, once.
        Assert.AreEqual(1, f.SelectNodes("capitalgain23").Count)
        Assert.AreEqual("20000", v("capitalgain23/STCG/STCGI1I2I3/consideration"))
        Assert.AreEqual("15000", v("capitalgain23/income_capital_gain"))
        Assert.AreEqual(2, f.SelectNodes("depreciation_Sch3/depreciation_allowable").Count)
        Assert.AreEqual("120000", v("depreciation_Sch3/total_wdv_prev_yr"))
        Assert.AreEqual("13000", v("depreciation_Sch3/total_depreciation_amt"))
        Assert.AreEqual("00123456", v("bankaccounts/bankaccount/accountnumber"))
        Assert.AreEqual("2005-09-15", v("advancetax2/advancetax/advtaxdate"))
        Assert.AreEqual("25000", v("tdsdetails216/TOT_TDS_SCHD_8870"))
        Assert.AreEqual(1, f.SelectNodes("tdsdetails216").Count)
        StringAssert.DoesNotContain("ZZZPZ9999Z", doc.OuterXml)
    End Sub

    <Test>
    Public Sub ReturnWithoutTaxAuditIsWellFormed()
        Dim f = Generate("C011").SelectSingleNode("/formpatterns/formno2")   ' no other_info to close
        Assert.AreEqual("Other Person", f.SelectSingleNode("name").InnerText)
        Assert.IsNull(f.SelectSingleNode("other_info"))
        StringAssert.DoesNotContain("ABCPK1234F", f.OuterXml)
    End Sub
End Class
