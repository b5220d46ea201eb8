Imports System.IO
Imports NUnit.Framework

''' <summary>The iTax link program's data: two Audit-Manager companies (1 with a vertical form, accounts,
''' fixed assets and 3CD answers; 2 with the older U_AMLink links), iTax's assessee 7 and its tax-audit items, and
''' AMitax.ini beside the exe.</summary>
Public Module LinkData
    Private ReadOnly Ini As String = Path.Combine(Bin, "AMitax.ini")

    Public Function Prepare(name As String, glrep As String, Optional linked As Boolean = True, Optional amPath As String = Nothing) As String
        Dim d = NewDir(name), am = Path.Combine(d, "am"), itax = Path.Combine(d, "itax")
        Directory.CreateDirectory(am) : Directory.CreateDirectory(itax)
        MakeDb(itax, "iTaxAM", "INSERT INTO Main VALUES('2024','C7','" & glrep & "','7','','','Firm',0);")
        MakeDb(am, "iTaxData", "INSERT INTO M_Q3CD VALUES(1,101,'a'),(2,102,'b'),(3,103,'c'),(4,0,'d');")
        MakeDb(am, "balancesheet", "INSERT INTO U_Company VALUES(1,'Alpha Traders'),(2,'Beta Industries');
INSERT INTO A3CD VALUES('1',1,'Yes'),('1',2,''),('1',3,'Cash basis'),('1',4,'X'),('2',1,'No');
INSERT INTO M_Vertical_Form(v_id,v_type,v_name,v_TempCode,V_Descr) VALUES (1,'BAL','SOURCES OF FUNDS','',''),
 (2,'BAL','Capital','CAP','Capital Account'),(3,'BAL','Current Liabilities','CL','Current Liabilities'),(4,'BAL','CAP+CL','TOT1','Total'),
 (5,'BAL','APPLICATION OF FUNDS','',''),(6,'BAL','Current Assets','CA','Current Assets'),(6.5,'BAL','Fixed Assets','FA',NULL),(7,'BAL','CA+FA','TOT2','Total'),
 (1,'PL','Income','INC','Revenue'),(2,'PL','Expenditure','EXP','Expenses'),(3,'PL','INC-EXP','TOT3','Net Profit');
INSERT INTO u_Account(Id,Code,A_Id,A_Name,A_Key,A_pKey,A_Type,A_TempCode,A_Group,A_Bal,A_pBal,A_Exp,A_Order,a_deb) VALUES
 (1,'1',2,'Capital Account','1','','Liabilities','CAP',1,0,0,0,1,0),(2,'1',3,'Proprietor''s Capital','1.1','1','Liabilities','',0,12000,10000,1,1,0),
 (3,'1',1,'Current Liabilities','6','','Liabilities','CL',1,0,0,0,2,0),(4,'1',6,'Sundry Creditors','6.1','6','Liabilities','',0,14000,8000,1,1,0),
 (5,'1',2,'Current Assets','2','','Assets','CA',1,0,0,1,1,1),(6,'1',3,'Cash in Hand','2.1','2','Assets','',0,25000,20000,1,1,1),
 (7,'1',4,'Bank','2.2','2','Assets','',0,15000,7000,1,2,1),(8,'1',2,'Revenue','4','','Income','INC',1,0,0,0,1,0),
 (9,'1',3,'Sales','4.1','4','Income','',0,50000,40000,1,1,0),(10,'1',4,'Other Income','4.2','4','Income','',0,2000,0,1,2,0),
 (11,'1',2,'Expenses','5','','Expenditure','EXP',1,0,0,1,1,1),(12,'1',3,'Purchases','5.1','5','Expenditure','',0,30000,25000,1,1,1),
 (13,'1',4,'Salaries','5.2','5','Expenditure','',0,8000,6000,1,2,1),(14,'2',3,'Capital','1.1','1','Liabilities','CAP',0,7000,0,1,1,0),
 (15,'2',3,'Cash','2.1','2','Assets','CA',0,9000,0,1,1,1),(16,'2',3,'Sales','4.1','4','Income','INC',0,3000,0,1,1,0),
 (17,'2',3,'Rent','5.1','5','Expenditure','EXP',0,1000,0,1,1,1),(18,'1',1,'Fixed Assets','3','','Assets','FA',1,0,0,0,3,1),
 (19,'1',7,'Furniture','3.1','3','Assets','',0,45000,0,1,1,1);
INSERT INTO U_ComAssets(code,f_name,f_gross,f_dep,f_net,f_pgross,f_pdep,f_pnet) VALUES('1','Furniture',50000,5000,45000,0,0,0);
INSERT INTO u_misc VALUES('1','TRANSFER',3,'Liabilities'),('2','TRANSFER',3,'Liabilities');
INSERT INTO U_AMLink VALUES('2',3,'Liabilities',1),('2',3,'Assets',3),('2',3,'Income',1),('2',3,'Expenditure',3);")
        MakeDb(itax, "Company", "INSERT INTO assessee VALUES(7,'Gupta and Sons');" &
               If(linked, "INSERT INTO misc_items(type,name1,name2,Am3) VALUES('AMLNK','1','7',0);", ""))
        MakeDb(itax, "Balance")
        MakeDb(itax, "tax", "INSERT INTO TaxAudit VALUES('BS_4',1,1,'Proprietor''s capital','','',''),('BS_4',2,2,'','Sundry creditors','',''),
 ('BS_4',3,3,'','','Cash-in-hand',''),('BS_4',4,4,'','','','Bank balance'),('PL_4',1,1,'Sales','','',''),('PL_4',2,2,'Other income','','',''),
 ('BS_4',5,5,'Fixed assets','','',''),('BS_4',6,6,'','Gross block','',''),('BS_4',7,7,'','Depreciation','',''),('BS_4',8,8,'','Net block','',''),
 ('PL_4',3,3,'Purchases','','',''),('PL_4',4,4,'Salaries','','','');")
        File.WriteAllText(Ini, "[AM]" & vbLf & "AMCODE=1" & vbLf & "AMPATH=" & If(amPath, am) & vbLf &
                          "[ITAX]" & vbLf & "ITAXAM=" & itax & "/" & vbLf & "PATH=" & itax & vbLf)
        Return d
    End Function

    ''' <summary>Rows of JALRIVIAGeneral (type|amt1|name8) and misc_items (type|name1|name2|Am3|Am4).</summary>
    Public Function Stored(d As String) As String
        Return Query(Path.Combine(d, "itax", "Balance.mdb"), "SELECT type,amt1,name8 FROM JALRIVIAGeneral ORDER BY type,amt1,name1;")
    End Function
    Public Function Links(d As String) As String
        Return Query(Path.Combine(d, "itax", "Company.mdb"), "SELECT type,name1,name2,Am3,Am4 FROM misc_items ORDER BY type,Am4,name2;")
    End Function

    ''' <summary>Clicks the top of a visible button: Mono draws these forms shorter than designed, so
    ''' only the top few pixels of the bottom bar's buttons show.</summary>
    Public Sub ClickTop(caption As String, Optional skip As String = "")
        Dim id = WaitWindow("^" & caption & "$")
        If id = skip Then id = Run("xdotool", "search --onlyvisible --name ""^" & caption & "$""").Split(ControlChars.Lf).First(Function(x) x.Trim() <> "" AndAlso x.Trim() <> skip).Trim()
        Click(id, 10, 2)
    End Sub

    ''' <summary>Double-clicks at x,y inside a window.</summary>
    Public Sub DoubleClick(window As String, x As Integer, y As Integer)
        Run("xdotool", "mousemove --window " & window & " " & x & " " & y & " click --repeat 2 --delay 120 1")
        Threading.Thread.Sleep(700)
    End Sub
End Module

<TestFixture, Category("J1")>
Public Class J1_TaxA
    <Test> Public Sub TaxaStoresTheNonBlankAnswersAndLeavesNoXml()
        Dim d = Prepare("J1", "TAXA")
        Assert.AreEqual(0, WaitExit(Start("iTaxLink")))
        Assert.AreEqual("TA|101.0|Yes" & vbLf & "TA|103.0|Cash basis", Stored(d))
        Assert.IsEmpty(Directory.GetFiles(Path.Combine(d, "itax"), "*.xml"))
    End Sub

    <Test> Public Sub WrongAmPathShowsTheConnectionMessageAndEnds()
        Dim d = Prepare("J1bad", "TAXA", amPath:="/nowhere")
        Dim p = Start("iTaxLink")
        Run("xdotool", "key --window " & WaitWindow("Information") & " Return", check:=False)   ' the window is gone before the key is let go
        Assert.AreEqual(0, WaitExit(p))
        Assert.AreEqual("", Stored(d))
    End Sub
End Class
