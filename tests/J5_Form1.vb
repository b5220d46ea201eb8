Imports System.IO
Imports System.Threading
Imports NUnit.Framework

''' <summary>J5: the Form 1 generator (003) writes one client's Form 1 XML from Data\JALRIVIATempN.mdb.</summary>
<TestFixture, Category("J5")>
Public Class J5_Form1
    ' A company client with two rows wherever the form has lists; C002 without tax audit (Ret_TaxAudit) and FBT (ret_FBT) rows,
    ' with no company nature and a TDS row without its section.
    Const Client As String =
"INSERT INTO ret_1 (code,Ass_name,PAN,DOB,Add1,R_Sec,Ori_Rev,Status,N_Company,Q_Rep,Q_Bus_Code1,Q_Bus_Desc1,Q_Bus_Code2,Q_Bus_Desc2,Bank_No,Bank_Type,BAnk_ECS,Bank_MICR,Bank_Add1,Bank)
 VALUES ('C001','Kaveri Mills Ltd','AAACK1234F','12/03/1990','12 Mill Road','139','1','1','1','2','0101','Spinning','0102','Weaving','0123456','SAVING','1','641002003','Race Course','State Bank');
INSERT INTO ret_MD_BE VALUES ('C001','SUB','Kaveri Yarns Ltd','1 Yarn St','','','AAACY1111A','',''),('C001','SUB','Kaveri Dyes Ltd','2 Dye St','','','AAACD2222B','',''),
 ('C001','MD','R Kumar','3 Park Ave','','','ABCPK3333C','Managing Director',''),('C001','MD','S Devi','4 Lake Rd','','','ABCPD4444D','Director',''),
 ('C001','BE','P Rao','5 Hill Rd','','','ABCPR5555E','','60'),('C001','BE','M Iyer','6 Bay Rd','','','ABCPI6666F','','40');
INSERT INTO Ret_eRET (code,C_TYPE,Txt1,Txt2,Txt3,Txt4) VALUES ('C001','GEN','CHE','W','2','1');
INSERT INTO Ret_eRET (code,C_TYPE,Txt2,Txt3,Txt4,Txt5,Txt6,Txt7) VALUES ('C001','VALLAVEX_C2','Cotton yarn','1','500','2000','300','2200');
INSERT INTO Ret_TaxAudit (code,Fig_9515,Fig_9630,Fig_9635,Fig_9640,Fig_9795,Fig_9890,Fig_9895,Fig_9900,Fig_9905) VALUES ('C001',1,1,1,1,7777,12.5,8.25,30,55);
INSERT INTO ret_Comp (code,Fig_702,Fig_703,Fig_760) VALUES ('C001',48000,1500000,1680000);
INSERT INTO ret_FBT (code,Fig_8551,Fig_8551_a,Fig_8552,Fig_8552_a,Fig_8573,Num_8574) VALUES ('C001',10000,2000,40000,2000,4000,1);
INSERT INTO ret_BS (code,Fig_9001,Fig_9005,Fig_9010,Fig_9020,Fig_9090,Fig_9250,Fig_9255,Fig_9265,Fig_9385,Fig_9390) VALUES ('C001',1000000,200000,350000,1550000,1550000,5000000,40000,5040000,4880000,160000);
INSERT INTO ret_PGBP (code,Fig_1,Fig_33) VALUES ('C001',240000,1500000);
INSERT INTO Ret_CGain (code,Fig_3390,Fig_3400,Fig_607,Fig_657) VALUES ('C001',70000,95000,50000,200000),('C001',70000,95000,15000,60000);
INSERT INTO Ret_Dep (code,GRP,Rate,Fig_4,Fig_12,Fig_8650) VALUES ('C001','Buildings','10',100000,12000,900000),('C001','Buildings','10','50000',5000,900000),('C001','Machinery & Plant','15',400000,69000,900000);
INSERT INTO Ret_House (code,Fig_307,Add_H1,Q2_H1,Q2_H2,Q2_H3) VALUES ('C001',120000,'7 Anna Salai             9 Mount Road             4 Beach Road',1,1,1);
INSERT INTO Ret_CFLoss (code,Fig_1_1,Fig_2_1,Fig_5_1,Fig_1_2,Fig_2_2,Fig_5_2,Fig_5_Tot) VALUES ('C001',2004,'31/10/04',30000,2005,'31/10/05',20000,50000);
INSERT INTO ret_Misc (code,Fig_262,Fig_236,Nat_1,AmtIn_1,AmtTax_1,Nat_2,AmtIn_2,AmtTax_2) VALUES ('C001',10000,10000,'STCG 111A',70000,7000,'Winnings',10000,3000);
INSERT INTO ret_taxes (code,D_Type,Srno,Date_Dep,Bank_Amt,BSR_Bank,SNO_Chal,Name_Bank,tan,TDS_Sec,Amt_Recd) VALUES
 ('C001','ADVTAX',1,'15/09/05',100000,'0510001','11','SBI','','',0),('C001','ADVTAX',2,'15/12/05',150000,'0510001','12','SBI','','',0),
 ('C001','SELFTAX',1,'20/10/06',8000,'0510001','21','SBI','','',0),('C001','SELFTAX',2,'25/10/06',2000,'0510001','22','SBI','','',0),
 ('C001','TDS',1,'30/06/05',2000,'','','Axis Bank','CHEA12345B','194A',20000),('C001','TDS',2,'30/09/05',3000,'','','HDFC Bank','MUMH12345C','194C',150000),
 ('C001','TCS',1,'30/06/05',500,'','','Forest Dept','CHEF12345D','206C',50000),('C001','TCS',2,'30/09/05',400,'','','Mines Dept','CHEM12345E','206C',40000);
INSERT INTO ret_1 (code,Ass_name,N_Company) VALUES ('C002','Godavari Traders Ltd',NULL);INSERT INTO ret_taxes (code,D_Type,Srno,Bank_Amt,tan) VALUES ('C002','TDS',1,700,'HYDG12345A');INSERT INTO ret_Comp (code,Fig_702) VALUES ('C002',100);
INSERT INTO ret_BS (code,Fig_9001) VALUES ('C002',1000);INSERT INTO ret_PGBP (code,Fig_1) VALUES ('C002',200);"

    ''' <summary>Makes the client's database, Drive.txt and itax.net (holding code), then runs the
    ''' program: Browse, the save dialog, Generate, and the closing message.</summary>
    Private Function Generate(name As String, code As String) As String
        Dim dir = NewDir(name)
        File.WriteAllText(Path.Combine(dir, "itax.net"), code & vbLf)
        File.WriteAllText(Path.Combine(Bin, "Drive.txt"), dir & vbLf)
        MakeDb(Path.Combine(Bin, "Data"), "JALRIVIATempN", Client)
        Dim xml = Path.Combine(dir, "Form1.xml")
        Dim p = Start("Form1Xml")
        WaitWindow("Xml Generator: Form 1")
        ClickButton("Browse")
        Dim dialog = WaitWindow("^Save As$")
        Thread.Sleep(500)
        Run("xdotool", "type --window " & dialog & " --delay 20 """ & xml & """")
        Run("xdotool", "key --window " & dialog & " Return")
        Thread.Sleep(1000)
        ClickButton("Generate")
        Dim msg = WaitWindow("^XML Generator$")
        Thread.Sleep(500)
        Run("xdotool", "key --window " & msg & " Return")
        Assert.That(WaitExit(p), [Is].EqualTo(0))
        Return xml
    End Function

    <Test>
    Public Sub WritesTheClientsForm1()
        Dim xml = Generate("j5", "C001")
        Dim f1 = XDocument.Load(xml).Root.Element("formno1")
        Assert.That(f1.Element("name").Value, [Is].EqualTo("Kaveri Mills Ltd"))
        Assert.That(f1.Element("doi").Value, [Is].EqualTo("1990-03-12"))
        Assert.That(f1.Element("area_cd").Value, [Is].EqualTo("CHE"))
        Assert.That(f1.Element("company_nature").ElementsAfterSelf().First().Name.LocalName, [Is].EqualTo("companydetails"))
        Dim names = Function(list As String, item As String, field As String) String.Join(",", f1.Element(list).Elements(item).Select(Function(e) e.Element(field).Value))
        Assert.That(names("companydetails", "companydetail", "compname"), [Is].EqualTo("Kaveri Yarns Ltd,Kaveri Dyes Ltd"))
        Assert.That(names("comp_mgmt_details", "comp_mgmt_detail", "Name"), [Is].EqualTo("R Kumar,S Devi"))
        Assert.That(names("beneficiary_details", "beneficiary_detail", "share_percent"), [Is].EqualTo("60,40"))
        Assert.That(names("business_details", "business_detail", "code"), [Is].EqualTo("0101,0102"))
        Assert.That(f1.Element("balance_sheet").Elements().Count(), [Is].EqualTo(20))
        Assert.That(f1.Element("profit_loss_account").Elements().Last().Value, [Is].EqualTo("160000"))
        Dim other = f1.Element("other_info")
        Assert.That(other.Elements().Select(Function(e) e.Name.LocalName).Skip(38).First(), [Is].EqualTo("principalitemdet"))
        Assert.That(other.Element("othinfo_material_consumption_perct").Value, [Is].EqualTo("55"))
        ' capitalgain and depreciation_Sch3: the two rows merged into one, the children first.
        Dim cg = f1.Element("capitalgain")
        Assert.That(cg.Element("STCG").Elements("STCGI1I2I3").Count(), [Is].EqualTo(2))
        Assert.That(cg.Element("LTCG").Elements("LTCGI1I2I3").Last().Element("consideration").Value, [Is].EqualTo("60000"))
        Assert.That(cg.Element("totalltcg").Value, [Is].EqualTo("70000"))
        Dim dep = f1.Element("depreciation_Sch3")
        Assert.That(dep.Elements("depreciation_allowable").Select(Function(e) e.Element("wdv_prev_yr").Value), [Is].EqualTo({"150000", "400000"}))
        Assert.That(dep.Element("total_depreciation_amt").Value, [Is].EqualTo("86000"))
        Assert.That(dep.Element("total_value_of_asset").Value, [Is].EqualTo("900000"))
        Assert.That(names("incomefromhousedetails", "incomefromhousedetail", "prop_address1").Replace(" ", ""), [Is].EqualTo("7AnnaSalai,9MountRoad,4BeachRoad"))
        Assert.That(names("bf_cf_losses_yr", "bf_cf_losses", "Dt_filed"), [Is].EqualTo("2004-10-31,2005-10-31"))
        Assert.That(names("viadeductions", "deductions-vi-a", "viacode"), [Is].EqualTo("236,262"))
        Assert.That(names("special_rate", "special_rate", "tax_amt"), [Is].EqualTo("7000,3000"))
        Assert.That(f1.Element("splrateincome").Value, [Is].EqualTo("10000"))
        Assert.That(names("FBT_details", "FBT_detail", "FBT_code"), [Is].EqualTo("8551,8552"))
        Assert.That(names("bankaccounts", "bankaccount", "bankname"), [Is].EqualTo("State Bank"))
        Assert.That(names("bankaccounts", "bankaccount", "accountnumber"), [Is].EqualTo("0123456"))
        Assert.That(names("advancetax1", "advancetax", "advtaxdate"), [Is].EqualTo("2005-09-15,2005-12-15"))
        Assert.That(names("selfasttax1", "SATax", "selfasttaxamt"), [Is].EqualTo("8000,2000"))
        Assert.That(names("tdsdetails1", "Tdsdetail", "tan"), [Is].EqualTo("CHEA12345B,MUMH12345C"))
        Assert.That(names("tcsdetails1", "tcsdetail", "totaltcs"), [Is].EqualTo("500,400"))
        Assert.That(File.Exists(xml & "_Dup"), [Is].False)
        ' C002: no other_info to close; FBT_Payable_Refundable (0) still ends the main figures.
        Dim f2 = XDocument.Load(Generate("j5-c002", "C002")).Root.Element("formno1")
        Assert.That(f2.Element("other_info"), [Is].Null)
        Assert.That(f2.Element("FBT_Payable_Refundable").Value, [Is].EqualTo("0"))
        Assert.That(f2.Element("tdsdetails1").Element("Tdsdetail").Element("tan").Value, [Is].EqualTo("HYDG12345A"))
    End Sub

    <Test>
    Public Sub ClientWithoutRecordWritesNothing()
        Dim xml = Generate("j5-none", "X999")
        Assert.That(File.Exists(xml), [Is].False)
    End Sub
End Class
