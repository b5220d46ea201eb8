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
        "('C1','ScheduleBFLA',0,'BusProfExclSpecProf.BFlossPrevYrUndSameHeadSetoff','70000')," &
        "('C1','Don100Percent',1,'TotDon','25000'),('C1','Don100Percent.DoneeWithPan',1,'DoneeWithPanName','PM CARES')," &
        "('C1','Don100Percent.DoneeWithPan',2,'DoneeWithPanName','CITY TRUST'),('C1','ScheduleMAT',0,'BookProfUs115JB','1250000')," &
        "('C1','PartB-TI',0,'TotalIncome','1240000'),('C1','Verification',0,'Place','MUMBAI');" &
        "insert into ret_taxes (code,d_type,bsr_bank,date_dep,sno_chal,bank_amt) values ('C1','IT','0510002','15/06/2019','00011',100000),('C1','IT','0510002','15/09/2019','00022',150000);" &
        "insert into ret_taxes (code,d_type,tan,name,year,circle,bank_amt,last_amt) values ('C1','TCS','MUMA12345B','SELLER ONE','2019',0,1200,1200),('C1','TCS','MUMA22222C','SELLER TWO','2019',0,800,800);" &
        "insert into ret_cgain (code,fig_s1,fig_l1) values ('C1',40000,90000); insert into ret_cfloss (code) values ('C1');" &
        "insert into ret_pgbp (code) values ('C1'); insert into ret_misc values ('C1','','');" &
        "insert into ret_taxauditnew (code,d_type,slno,pslno,xmlhead,fig,figure,headbreak) values ('C1','BS_6',1,1,'ShareCapital',0,'100000',0)," &
        "('C1','BS_6',2,2,'TotEquityAndLiabilities',0,'500000',0),('C1','BS_6',3,3,'TotalAssets',0,'500000',0),('C1','OI_6',1,1,'PercentageOfStock',0,'0',0)," &
        "('C1','PL_6',1,1,'TradingAccount',1,'',0),('C1','PL_6',2,2,'GrossProfitFrmBusProf',0,'1250000',0),('C1','PL_6',3,3,'TotCreditsToPL',0,'1300000',0)," &
        "('C1','PL_6',4,4,'PBT',0,'1250000',0),('C1','PL_6',5,5,'PartnerAccBalTrf',0,'0',0),('C1','PL_6',6,6,'',0,'',0),('C1','PL_6',7,7,'NetProfit',0,'0',0);"

    <Test>
    Public Sub CompanyReturnIsWrittenRecordedAndHandedToForm2()
        Dim dir = NewDir("J8")
        Dim data = Path.Combine(Bin, "Data")
        Directory.CreateDirectory(data)
        Dim db = MakeDb(data, "JALRIVIATempN", Client)
        File.WriteAllText(Path.Combine(dir, "itax.net"), "C1" & vbLf)
        File.WriteAllText(Path.Combine(Bin, "Drive.txt"), dir & "\" & vbLf)
        Dim xml = Path.Combine(dir, "AAACA1234B_ITR6.xml")

        Dim p = Start("ITR6")
        Try
            Dim w = WaitWindow("^ITR-6$")
            Thread.Sleep(1000)
            ClickButton(w, "Browse")
            Dim s = WaitWindow("^Save$")
            Thread.Sleep(500)
            Keys(s, "ctrl+a")
            TypeText(s, xml)
            Keys(s, "Return")
            Thread.Sleep(1000)
            ClickButton(w, "Generate")
            ' No digest tool beside the exe here unless the suite ships it: answer its message if it comes.
            Dim until = Now.AddSeconds(60)
            Do Until Visible("^Form2$") Or Now > until
                If Visible("^ITR6$") Then Keys(WaitWindow("^ITR6$"), "Return")
                Thread.Sleep(500)
            Loop
            Assert.That(Visible("^Form2$"), "Form2 is shown after the return is written")
        Finally
            Try : p.Kill() : Catch : End Try
        End Try

        Dim text = File.ReadAllText(xml)
        Dim doc As New Xml.XmlDocument
        doc.LoadXml(text)
        For Each figure In {"AAACA1234B", "ACME WIDGETS PRIVATE LIMITED", "RAVI KUMAR", "ANITA RAO", "1250000", "PM CARES",
                            "CITY TRUST", "1240000", "0510002", "2019-09-15", "MUMA22222C", "TotalTaxPayments>250000<", "TotalSchTCS>2000<"}
            StringAssert.Contains(figure, text)
        Next
        Assert.That(text.IndexOf("<ITRForm:PartA_GEN1") < text.IndexOf("<ITRForm:ScheduleBFLA") And
                    text.IndexOf("<ITRForm:ScheduleBFLA") < text.IndexOf("<ITRForm:PartB-TI") And
                    text.IndexOf("<ITRForm:PartB_TTI") < text.IndexOf("<ITRForm:ScheduleIT"), "sections in the return's order")
        Assert.That(text, Does.Match("<ITRForm:Digest>[^<]*</ITRForm:Digest>"))
        Assert.AreEqual("C1|" & xml, Query(db, "select code, filename from table1"))
    End Sub

    Private Shared Function Visible(title As String) As Boolean
        Dim psi As New ProcessStartInfo("xdotool", "search --onlyvisible --name """ & title & """") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using q = Process.Start(psi)
            Dim o = q.StandardOutput.ReadToEnd()
            q.WaitForExit()
            Return o.Trim() <> ""
        End Using
    End Function

    ''' <summary>Clicks the middle of a button of the form (found by its caption), as a person would.</summary>
    Private Shared Sub ClickButton(form As String, caption As String)
        Dim b = WaitWindow("^" & caption & "$")
        Dim geo = Run("xdotool", "getwindowgeometry --shell " & b).Split(ControlChars.Lf)
        Dim v = geo.Where(Function(l) l.Contains("=")).ToDictionary(Function(l) l.Split("="c)(0), Function(l) Val(l.Split("="c)(1)))
        Run("xdotool", "mousemove " & (v("X") + v("WIDTH") \ 2) & " " & (v("Y") + v("HEIGHT") \ 2) & " click 1")
        Thread.Sleep(500)
    End Sub
End Class
