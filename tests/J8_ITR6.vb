Imports System.IO
Imports System.Threading
Imports NUnit.Framework

''' <summary>J8: the ITR-6 return of a 2020-21 company client, through the ITR6 program's Browse and Generate.</summary>
<TestFixture, Category("J8")>
Public Class J8_ITR6
    Const Client As String = "insert into ret_1 (code,Ass_name,PAN,ASSYR,Ori_Rev) values ('C1','ACME WIDGETS PRIVATE LIMITED','AAACA1234B','2020-21','0');" &
        "insert into ret_itr6 values ('C1','PartA_GEN1',0,'CINissuedByMCA','U12345MH2001PTC123456'),('C1','PartA_GEN1',0,'PinCode','400001')," &
        "('C1','KeyPersons',1,'Name','RAVI KUMAR'),('C1','KeyPersons',1,'Designation','DIRECTOR'),('C1','KeyPersons',2,'Name','ANITA RAO')," &
        "('C1','ShareHolderInfo',1,'Name','RAVI KUMAR'),('C1','ShareHolderInfo',1,'PercentShareHeld','60'),('C1','ShareHolderInfo',2,'Name','ANITA RAO')," &
        "('C1','CorpScheduleBP',0,'ProfBfrTaxPL','1250000'),('C1','ScheduleDEP',0,'TotalDepreciation','85000')," &
        "('C1','ScheduleBFLA',0,'BusProfExclSpecProf.BFlossPrevYrUndSameHeadSetoff','70000'),('C1','ScheduleVIA',0,'Section80G','12500')," &
        "('C1','Don100Percent',1,'TotDon','25000'),('C1','Don100Percent.DoneeWithPan',1,'DoneeWithPanName','PM CARES')," &
        "('C1','Don100Percent.DoneeWithPan',2,'DoneeWithPanName','CITY TRUST'),('C1','ScheduleMAT',0,'BookProfUs115JB','1250000')," &
        "('C1','PartB-TI',0,'TotalIncome','1240000'),('C1','Verification',0,'Place','MUMBAI'),('C1','ScheduleMAT',0,'FinancialStamentFlag','Y')," &
        "('C1','ManfactrConcern',1,'ItemName','STEEL'),('C1','ManfactrConcern',1,'Consumption','900'),('C1','ManfactrConcern',2,'ItemName','ZINC')," &
        "('C1','FinishrByProd',1,'ItemName','WIDGET'),('C1','FinishrByProd',2,'ItemName','BOLT');" &
        "insert into ret_dep1 (code,d_type,grp,descr,fig_1) values ('C1','80IC','Sikkim','UNIT A',20000),('C1','80IC','Himachal Pradesh','UNIT B',15000);" &
        "insert into ret_dep1 (code,d_type,descr,fig_1,fig_2,fig_3) values ('C1','NEWBA','YES','JAKA0000001','Jammu & Kashmir Bank','0001234567');" &
        "insert into ret_cgain (code,fig_s1,fig_l1) values ('C1',40000,90000);" &
        "insert into ret_cfloss (code,fig_2_1,fig_4_1) values ('C1','30/09/2018',70000);" &
        "insert into ret_pgbp (code) values ('C1'); insert into ret_misc (code) values ('C1');" &
        "insert into ret_taxauditnew (code,d_type,slno,pslno,xmlhead,fig,figure,headbreak) values ('C1','BS_6',1,1,'ShareCapital',0,'100000',0)," &
        "('C1','BS_6',2,2,'TotEquityAndLiabilities',0,'500000',0),('C1','BS_6',3,3,'TotalAssets',0,'500000',0),('C1','OI_6',1,1,'PercentageOfStock',0,'0',0)," &
        "('C1','PL_6',10,10,'TradingAccount',1,'',0),('C1','PL_6',190,12,'UnionExciseDuty',0,'0',0),('C1','PL_6',8028,13,'GrossProfitTrnsfFrmTrdAcc',0,'1250000',0)," &
        "('C1','PL_6',20,20,'GrossProfitFrmBusProf',0,'1250000',0),('C1','PL_6',30,30,'TotCreditsToPL',0,'1300000',0),('C1','PL_6',40,40,'PBT',0,'1250000',0)," &
        "('C1','PL_6',50,50,'PartnerAccBalTrf',0,'0',0),('C1','PL_6',60,60,'',0,'',0),('C1','PL_6',70,70,'NetProfit',0,'0',0);"
    Const Taxes As String = "insert into efile (code,type,txt1,num1,num2,num3) values ('C1','MANU','STEEL',850,94,5),('C1','MANU','ZINC',95,95,1);" &
        "insert into ret_taxes (code,d_type,bsr_bank,date_dep,sno_chal,bank_amt) values ('C1','IT','0510002','15/06/2019','00011',100000),('C1','IT','0510002','15/09/2019','00022',150000);" &
        "insert into ret_taxes (code,d_type,tan,name,year,circle,bank_amt,last_amt) values ('C1','TCS','MUMA12345B','SELLER ONE','2019',0,1200,1200),('C1','TCS','MUMA22222C','SELLER TWO','2019',0,800,800);" &
        "insert into ret_taxes (code,d_type,nat_payment,tan,year,circle,bank_amt,last_amt,amt_recd) values ('C1','TDS','Interest','DELB11111A','2019',0,5000,5000,50000),('C1','TDS','Rent','DELC22222B','2019',0,9000,9000,90000);"

    <Test>
    Public Sub CompanyReturnIsWrittenWithDigestRecordedAndHandedToForm2()
        Dim text = Generate(Client & Taxes)
        For Each figure In {"AAACA1234B", "ACME WIDGETS PRIVATE LIMITED", "RAVI KUMAR", "ANITA RAO", "1250000", "85000", "PM CARES",
                            "CITY TRUST", ">12500<", "1240000", "0510002", "2019-09-15", "MUMA22222C", "DELC22222B",
                            "TotalTaxPayments>250000<", "TotalSchTCS>2000<", "BFlossPrevYrUndSameHeadSetoff>70000<", "TotSchedule80_IC>35000<",
                            "Jammu &amp; Kashmir Bank"}
            StringAssert.Contains(figure, text)
        Next
        Assert.That(text.IndexOf("<ITRForm:PartA_GEN1") < text.IndexOf("<ITRForm:ScheduleBFLA") And
                    text.IndexOf("<ITRForm:ScheduleBFLA") < text.IndexOf("<ITRForm:PartB-TI") And
                    text.IndexOf("<ITRForm:PartB_TTI") < text.IndexOf("<ITRForm:ScheduleIT") And
                    text.IndexOf("<ITRForm:ScheduleIT") < text.IndexOf("<ITRForm:Verification"), "sections in the return's order")
        Assert.That(text, Does.Match("<ITRForm:ManfactrConcern>\s*<ITRForm:RawMaterial>\s*<ITRForm:ItemName>STEEL<[\s\S]*?YieldFinishedProducts>850<[\s\S]*?ZINC<[\s\S]*?YieldFinishedProducts>95<"), "raw materials with their yields")
        Assert.That(text, Does.Match("<ITRForm:TotalDeductions>0</ITRForm:TotalDeductions>\s*</ITRForm:DeductionsProfUs115JB>"), "MAT deductions with their own total")
        Assert.That(text, Does.Match("<ITRForm:Digest>[A-Za-z0-9+/=]{20,}</ITRForm:Digest>"), "digest from iTAX_ITR, Ind AS too")
        Assert.AreEqual("C1|" & Xml, Query(Db, "select code, filename from table1"))
    End Sub

    <Test>
    Public Sub ClientWithoutEfileRowsOrTaxesStillGetsAWellFormedReturn()
        Dim text = Generate(Client)
        StringAssert.DoesNotContain("<ITRForm:ScheduleIT", text)
        StringAssert.DoesNotContain("<ITRForm:ScheduleTCS", text)
        StringAssert.Contains("ACME WIDGETS PRIVATE LIMITED", text)
        Assert.That(text, Does.Match("<ITRForm:ScheduleDDT >\s*</ITRForm:ScheduleDDT>\s*<ITRForm:ScheduleTR1 "), "empty ScheduleDDT")
        Assert.That(text, Does.Match("<ITRForm:ScheduleFA >\s*</ITRForm:ScheduleFA>\s*<ITRForm:ScheduleDI>"), "empty ScheduleFA")
    End Sub

    Private Db, Xml As String

    ''' <summary>Makes the client, runs ITR6 with the start command (Browse, Save dialog, Generate) until
    ''' Form2 shows, and returns the return's text once it has loaded as XML.</summary>
    Private Function Generate(sql As String) As String
        Dim dir = NewDir("J8itr6")
        Dim data = Path.Combine(Bin, "Data")
        Directory.CreateDirectory(data)
        Db = MakeDb(data, "JALRIVIATempN", sql)
        File.WriteAllText(Path.Combine(dir, "itax.net"), "C1" & vbLf)
        File.WriteAllText(Path.Combine(Bin, "Drive.txt"), dir & "\" & vbLf)
        Xml = Path.Combine(dir, "acme.xml")              ' typed into the dialog: no capitals

        Dim p = Start("ITR6")
        Try
            WaitWindow("^ITR-6$")
            Thread.Sleep(1000)
            ClickButton("Browse")
            Keys(WaitWindow("^Save$"), "ctrl+a")        ' over the name Browse offers
            AnswerFileDialog("Save", Xml)
            ClickButton("Generate")
            WaitWindow("^Check TAN$", 120)
        Finally
            Try : p.Kill() : Catch : End Try
        End Try
        Dim text = File.ReadAllText(Xml)
        Dim doc As New Xml.XmlDocument
        doc.LoadXml(text)
        Return text
    End Function
End Class
