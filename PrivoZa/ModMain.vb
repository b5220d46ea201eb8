Imports System.Data
Imports System.Data.Odbc
Imports System.Security.Cryptography
Imports System.IO
Module ModMain
    Public AmCode, Amstatus, GlDrive, GLType, GLAMPath, GLiTaxPath As String, GLId As Double
    Public GL1, GL2, GL3, GL4, GL5, GL6 As String
    Public GLSt_Date, GLEd_Date As Date, GLAss_Yr As String
    Public GLDbName, GLSvrName As String, LoginNM, LoginPwd As String
    ''' <summary>
    ''' CnnSQL is opened on balancesheet.mdb by MDB_Connection2 and CnnMDB on iTaxData.mdb by
    ''' MDB_Connection. Both are Access files found through ODBC, despite the name CnnSQL.
    ''' </summary>
    Public CnnSQL, CnnMDB As New OdbcConnection
    Public GLSameGroup As Boolean = False, GLSch As Boolean = False
    Public GLTitle As String = "An JALRIVIA Software", GLMDATitle As String = "[Audit Manager]", GLPreYr As Boolean = True
    Public GlComma As Boolean = True, GLDrCr As Boolean = False, count As Integer = 1, TempItem As New ListBox, TempItem2 As New ListBox
    Public Function MDB_Connection() As Boolean
        Dim rN As String = "DBQ=" + GLAMPath + "\iTaxData.mdb;DefaultDir=" + GLAMPath + ";Driver={Microsoft Access Driver (*.mdb)};DriverId=25;FIL=MS Access;FILEDSN=" + GLAMPath + "\Temp2.dsn;MaxBufferSize=2048;MaxScanRows=8;PageTimeout=5;PWD=YOUR_DB_PASSWORD;SafeTransactions=0;Threads=3;UID=admin;UserCommitSync=Yes;"
        Try
            CnnMDB.ConnectionString = rN
            ' Returns True only when this call opens the connection. A connection that is already
            ' open gives False, and main then stops.
            If Not CnnMDB.State = ConnectionState.Open Then
                CnnMDB.Open()
                Return True
            End If
        Catch ex As Exception
            MsgBox("[" & ex.ToString & "]" & vbNewLine & " Error in MDB Connection.", MsgBoxStyle.Critical, GLMDATitle + ":- Information")
        End Try
        Return False
    End Function
    Public Function MDB_Connection2() As Boolean
        Dim rN As String = "DBQ=" + GLAMPath + "\balancesheet.mdb;DefaultDir=" + GLAMPath + ";Driver={Microsoft Access Driver (*.mdb)};DriverId=25;FIL=MS Access;FILEDSN=" + GLAMPath + "\Temp3.dsn;MaxBufferSize=2048;MaxScanRows=8;PageTimeout=5;PWD=;SafeTransactions=0;Threads=3;UID=admin;UserCommitSync=Yes;"
        Try
            CnnSQL.ConnectionString = rN
            If Not CnnSQL.State = ConnectionState.Open Then
                CnnSQL.Open()
                Return True
            End If
        Catch ex As Exception
            MsgBox("[" & ex.ToString & "]" & vbNewLine & " Error in MDB Connection.", MsgBoxStyle.Critical, GLMDATitle + ":- Information")
        End Try
        Return False
    End Function
    ''' <summary>
    ''' The reader is returned still open after its command is disposed. The caller owns it and must
    ''' close it before reusing the connection for another reader.
    ''' </summary>
    Public Sub ExecuteReader(ByVal Qry As String, ByRef dReader As OdbcDataReader, ByVal Cnn As OdbcConnection)
        Dim DCmd As New OdbcCommand(Qry, Cnn)
        Try
            dReader = DCmd.ExecuteReader()
            DCmd.Dispose()
        Catch ex As Exception
        End Try
    End Sub
    Public Sub ExecuteSQL(ByVal Qry As String)
        Try
            Dim DCmd As New OdbcCommand(Qry, CnnSQL)
            DCmd.ExecuteNonQuery()
            DCmd.Dispose()
        Catch ex As Exception
        End Try
    End Sub
    Public Sub ExecuteSQL(ByVal Qry As String, ByVal cnn As OdbcConnection)
        Try
            Dim DCmd As New OdbcCommand(Qry, cnn)
            DCmd.ExecuteNonQuery()
            DCmd.Dispose()
        Catch ex As Exception
        End Try
    End Sub
    Public Sub SET_CmbTable(ByRef cmbTable As DataTable)
        cmbTable.Clear()
        cmbTable.Columns.Add("ID", Type.GetType("System.Double"))
        cmbTable.Columns.Add("CmbName", Type.GetType("System.String"))
        cmbTable.Columns.Add("F1", Type.GetType("System.String"))
        cmbTable.Columns.Add("F2", Type.GetType("System.String"))
        cmbTable.Columns.Add("F3", Type.GetType("System.String"))
        cmbTable.Columns.Add("F4", Type.GetType("System.String"))
        cmbTable.Columns.Add("F5", Type.GetType("System.String"))
    End Sub
    Public Sub Fill_Combo(ByVal Qry As String, ByRef cmb As ComboBox, ByRef cmbTable As DataTable)
        Dim mRow As DataRow, mReader As OdbcDataReader = Nothing, Cnt As Integer = 0
        Cnt = 0 : cmb.Items.Clear()
        ' Rows added by this method are still in the Added state, so Delete removes them outright
        ' and the next row moves into index Cnt. That is why Cnt advances only when a row is kept.
        While Cnt < cmbTable.Rows.Count
            If cmbTable.Rows(Cnt).Item(1) = cmb.Name Then
                cmbTable.Rows(Cnt).Delete()
            Else
                Cnt += 1
            End If
        End While
        ExecuteReader(Qry, mReader, CnnSQL)
        Do While mReader.Read
            cmb.Items.Add(mReader.Item(0))
            mRow = cmbTable.NewRow
            ' ID is the item's index in cmb.Items, which ties each row back to its combo entry.
            mRow.Item("ID") = cmb.Items.Count - 1
            mRow.Item("CmbName") = cmb.Name
            If mReader.FieldCount >= 1 Then
                ' Reader column n goes to table column n + 1, so query columns 1 to 5 fill F1 to
                ' F5. Column 0 is the display text.
                For Cnt = 1 To mReader.FieldCount - 1
                    mRow.Item(Cnt + 1) = mReader.Item(Cnt)
                Next
            End If
            cmbTable.Rows.Add(mRow)
        Loop
    End Sub
    Private Sub KeyLock(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If e.KeyChar = "'" Then e.KeyChar = ""
    End Sub
    ''' <summary>
    ''' Only controls placed directly on the form are covered. Combo boxes inside panels or group
    ''' boxes are not reached.
    ''' </summary>
    Public Sub Lock_KeyPress(ByRef Obj As Form)
        Dim Control As Control
        For Each Control In Obj.Controls
            If TypeOf Control Is ComboBox Then AddHandler Control.KeyPress, New KeyPressEventHandler(AddressOf KeyLock)
        Next
    End Sub
    Public Sub ClearControl(ByRef Obj As Form)
        Dim Ctrl As Control
        For Each Ctrl In Obj.Controls
            If TypeOf Ctrl Is TextBox Or TypeOf Ctrl Is ComboBox Then Ctrl.Text = ""
        Next
    End Sub
    ''' <summary>
    ''' Turns day-month-year into year-month-day, accepting ".", "/" or "-" as separators. For
    ''' example, "05/04/2021" becomes "2021-04-05". The input needs two separators.
    ''' </summary>
    Public Function VallavexDate(ByVal rDate As String) As String
        Dim dt_Month, dt_Year, dt_Day As String, Pos1, Pos2 As Integer
        If rDate <> "" Then
            rDate = Replace(Replace(rDate, ".", "-"), "/", "-")
            Pos1 = InStr(1, rDate, "-") : Pos2 = InStr(Pos1 + 1, rDate, "-")
            dt_Day = Mid(rDate, 1, Pos1 - 1)
            dt_Month = Mid(rDate, Pos1 + 1, Pos2 - Pos1 - 1)
            dt_Year = Mid(rDate, Pos2 + 1)
            rDate = dt_Year & "-" & dt_Month & "-" & dt_Day
        End If
        Return rDate
    End Function
    Public Sub SetCenter(ByVal ObjParent As Control, ByVal ObjChild As Control)
        ObjParent.Controls.Add(ObjChild)
        ObjChild.Left = (ObjParent.Width - ObjChild.Width) / 2
        ObjChild.Top = (ObjParent.Height - ObjChild.Height) / 2
        ObjChild.BringToFront()
    End Sub
    Public Sub SetCenter(ByVal ObjParent As Form, ByVal ObjChild As Form, Optional ByVal MakeChild As Boolean = False)
        If MakeChild Then ObjChild.MdiParent = ObjParent
        ObjChild.Left = (ObjParent.Width - ObjChild.Width) / 2
        ObjChild.Top = (ObjParent.Height - 40 - ObjChild.Height) / 2
    End Sub
    ''' <summary>
    ''' Returns dd-MM-yyyy. On an invalid date it shows a message box and returns "". Blank input
    ''' returns "" with no message.
    ''' </summary>
    Public Function Dateval(ByVal TempText As String) As String
        Dim Cnt, MthInt, YrInt, DtInt As Integer, Ctr As Integer, MTmp, YrTmp, DtTmp, RTmp, RTmp1, TmpText1, AMonth() As String
        If Trim(TempText) <> "" Then
            RTmp = "" : AMonth = {"JAN", "FEB", "MAR", "APR", "MAY", "JUN", "JUL", "AUG", "SEP", "OCT", "NOV", "DEC"}
            MthInt = 0 : TmpText1 = TempText : TmpText1 = Replace(TmpText1, "/", "-")
            TmpText1 = Replace(TmpText1, ".", "-")
            If InStr(1, TmpText1, "-") = 0 Then
                ' A date typed without separators is split as two day digits, two month digits and
                ' the rest. For example, "050421" becomes "05-04-21" and finally "05-04-2021".
                If Len(TmpText1) > 4 Then TmpText1 = Mid(TmpText1, 1, 2) & "-" & Mid(TmpText1, 3, 2) & "-" & Mid(TmpText1, 5)
            End If
            For Cnt = 1 To Len(TmpText1)
                If Mid(TmpText1, Cnt, 1) = "-" Then Ctr = Ctr + 1
            Next
            ' Exactly two separators are required. None, one, or more than two are rejected.
            If InStr(TmpText1, "-") = 0 Or InStr(TmpText1, "-") = InStrRev(TmpText1, "-") Or Ctr > 2 Then
                MsgBox("Invalid Date Format", MsgBoxStyle.Critical, GLMDATitle + " - Date Error")
                Return ""
            End If
            MTmp = Mid(TmpText1, InStr(TmpText1, "-") + 1, InStrRev(TmpText1, "-") - InStr(TmpText1, "-") - 1)
            MTmp = UCase(MTmp) : MthInt = Val(MTmp)
            'Getting Month from text
            If MthInt = 0 Then
                For Cnt = 0 To 11
                    If AMonth(Cnt) = MTmp Then MthInt = Cnt + 1 : Exit For
                Next
            End If
            If MthInt < 1 Or MthInt > 12 Then
                MsgBox("Invalid Month", MsgBoxStyle.Critical, GLMDATitle + " - Date Error")
                Return ""
            End If
            DtInt = Val(Mid(TmpText1, 1, InStr(TmpText1, "-") - 1))
            YrInt = Val(Mid(TmpText1, InStrRev(TmpText1, "-") + 1, Len(TmpText1) - InStrRev(TmpText1, "-")))
            ' Two-digit years from 30 to 99 become 19xx, and years under 30 become 20xx. For
            ' example, 29 becomes 2029 and 30 becomes 1930. Three-digit years are left unchanged.
            If Len(CStr(YrInt)) < 4 Then
                If YrInt > 29 And YrInt < 100 Then
                    YrInt = YrInt + 1900
                ElseIf YrInt < 30 Then
                    YrInt = YrInt + 2000
                End If
            End If
            'Checking Year is valid or not
            If Val(YrInt) > 9999 Then
                MsgBox("Invalid Year", MsgBoxStyle.Critical, GLMDATitle + " - Date Error")
                Return ""
            End If
            'Checking days with months
            If (Val(MTmp) = 1 Or Val(MTmp) = 3 Or Val(MTmp) = 5 Or Val(MTmp) = 7 Or Val(MTmp) = 8 Or Val(MTmp) = 10 Or Val(MTmp) = 12) And (DtInt > 31 Or DtInt < 1) Then
                MsgBox("Invalid Month Days", MsgBoxStyle.Critical, GLMDATitle + " - Date Error") : Return ""
            End If
            If (Val(MTmp) = 4 Or Val(MTmp) = 6 Or Val(MTmp) = 9 Or Val(MTmp) = 11) And (DtInt > 30 Or DtInt < 1) Then
                MsgBox("Invalid Month Days", MsgBoxStyle.Critical, GLMDATitle + " - Date Error") : Return ""
            End If
            If Val(MTmp) = 2 Then ' Leap Year Checking
                ' Any year divisible by 4 allows 29 February.
                If YrInt Mod 4 = 0 And (DtInt > 29 Or DtInt < 1) Then
                    MsgBox("Invalid month days", MsgBoxStyle.Critical, GLMDATitle + " - Date Error") : Return ""
                End If
                If Not (YrInt Mod 4 = 0) And (DtInt > 28 Or DtInt < 1) Then
                    MsgBox("Invalid month days", MsgBoxStyle.Critical, GLMDATitle + " - Date Error") : Return ""
                End If
            End If
            Return Format(DtInt, "00") & "-" & Format(Val(MTmp), "00") & "-" & YrInt
        Else
            Return ""
        End If
    End Function
    Public Sub NotReady_Message()
        MsgBox("This options is not yet ready. It works after some days.", MsgBoxStyle.Information, GLMDATitle + ":- Information")
    End Sub
    Public Enum rN
        Amount = 1
        OnlyNumber = 2
    End Enum
    Public Enum rF
        Def = 1
        Indian = 2
        Million = 3
    End Enum
    ''' <summary>
    ''' Amount gives two decimals. Grouping through ClsFormat happens only when both IsComma and the
    ''' global GlComma are True.
    ''' </summary>
    Public Function FormatN(ByVal Num As Double, Optional ByVal NumType As rN = rN.Amount, Optional ByVal IsComma As Boolean = True, Optional ByVal nFormat As rF = rF.Indian) As String
        Dim Result As String = "", nFormatObj As New ClsFormat
        Num = ValR(Num)
        If NumType = rN.Amount Then
            Result = Format(Num, "###0.00")
        Else
            Result = Num
        End If
        If IsComma And GlComma Then Result = nFormatObj.dFormatNUM(Result, nFormat)
        ' A result that begins with "-," has that comma removed, so the minus sign sits directly
        ' before the digits.
        If Trim(Mid(Result, 1, 2)) = "-," Then Result = Replace(Result, "-,", "-")
        Return Result
    End Function
    ''' <summary>
    ''' Blank gives 0. Commas are removed before Val, so "1,23,456.50" gives 123456.5. Val stops at
    ''' the first character that is not part of a number.
    ''' </summary>
    Public Function ValR(ByVal rValue As String) As Double
        If rValue = "" Then rValue = "0"
        Return Val(Replace(rValue, ",", ""))
    End Function

    ''' <summary>
    ''' Qry must already contain a WHERE clause and return a column named rSum, because " AND
    ''' a_deb=..." is appended to it. The result is debit total minus credit total. For example,
    ''' with 500 debit and 200 credit, Assets or Expenditure give 300 and any other type gives -300.
    ''' </summary>
    Public Function SUM(ByVal A_Type As String, ByVal Qry As String) As Double
        Dim SM As Double = 0, DbSUM As New VallavexTable
        DbSUM.OpenTable(Qry + " AND a_deb=1", CnnSQL) : SM = Val(DbSUM.Rows(0).Item("rSum") & "")
        DbSUM.OpenTable(Qry + " AND a_deb=0", CnnSQL) : SM = SM - Val(DbSUM.Rows(0).Item("rSum") & "")
        DbSUM.Dispose()
        Select Case A_Type
            Case "Assets", "Expenditure" : Return Val(SM)
            Case Else : Return Val(SM) * -1
        End Select
    End Function
    ''' <summary>
    ''' Reads AMitax.ini from the program folder. GLAMPath and GlDrive must be set here before any
    ''' connection string or XML path is built from them.
    ''' </summary>
    Private Sub GetDetails()
        Dim iniFile As New clsIniFile

        iniFile.INIFileName = Application.StartupPath & "\AMitax.ini"

        AmCode = iniFile.GetValue("AM", "AMCODE")
        GLType = iniFile.GetValue("AM", "RTYPE")
        GLAMPath = iniFile.GetValue("AM", "AMPATH")
        Amstatus = iniFile.GetValue("AM", "AMSTATUS")
        GlDrive = iniFile.GetValue("ITAX", "ITAXAM")
        GLiTaxPath = iniFile.GetValue("ITAX", "PATH")

        iniFile = Nothing
    End Sub
    <STAThread()> _
    Public Sub main()
        ' Each connection must succeed in order. The first failure ends the program without
        ' opening any form.
        GetDetails()
        If Not mdiTax.MDB_Connection3() Then Exit Sub
        mdiTax.GetCompanyDetails()
        If Not MDB_Connection() Then Exit Sub
        If Not MDB_Connection2() Then Exit Sub
        If Not mdiTax.MDB_Connection4() Then Exit Sub
        If Not mdiTax.MDB_Connection5() Then Exit Sub
        If Not mdiTax.MDB_Connection6() Then Exit Sub

        mdiTax.CreateXSD_Tree2()
        Dim iValue As Boolean = False
        Dim updateMethod As DataRow
        Select Case UCase(mdiTax.Glrep)
            Case "TAXA"
                Dim DT_AM As New VallavexTable, DTameX As New VallavexTable, I As Integer
                If AmCode = "" Then MsgBox("No Data to Import.", MsgBoxStyle.Information, GLMDATitle + ":- Information") : Exit Sub
                DT_AM.OpenTable("SELECT s_no,iTaxNo from M_Q3CD where itaxno > 0", CnnMDB)
                If DT_AM.Rows.Count > 0 Then
                    For I = 0 To DT_AM.Rows.Count - 1
                        ' Quotes in AmCode are doubled so that it stays a single SQL string
                        ' literal. s_no passes through Val, so only a number is inserted.
                        DTameX.OpenTable("SELECT iTax from A3CD where code='" & Replace(Trim(AmCode), "'", "''") & "' and s_no=" & Val(DT_AM.Value(I, "s_no") & ""), CnnSQL)
                        If DTameX.Rows.Count > 0 Then

                            ' Only non-blank iTax values are queued. iValue records whether any
                            ' were queued, so no file is written when there are none.
                            If Trim(DTameX.Value(0, "iTax") & "") <> "" Then
                                iValue = True
                                updateMethod = mdiTax.rs_AM.NewRow()
                                updateMethod("iTaxNo") = Val(DT_AM.Value(I, "itaxno") & "")
                                updateMethod("iTaxValue") = Trim(DTameX.Value(0, "iTax") & "")
                                mdiTax.rs_AM.Rows.Add(updateMethod)
                            End If

                        End If

                    Next

                    If iValue = True Then
                        ' DataTable.WriteXml uses the table name for row elements under a
                        ' DocumentElement root. These must match the names passed to
                        ' StoreDataFromXML.
                        mdiTax.rs_AM.TableName = "A3CD"
                        mdiTax.rs_AM.WriteXml(GlDrive + "\TAXA" & mdiTax.GlCode & ".xml")
                        frmiTaxLink.StoreDataFromXML(GlDrive + "\TAXA" & mdiTax.GlCode & ".xml", "DocumentElement", "A3CD", "TA")
                        ' The XML file exists only for this hand-off and is deleted once it has
                        ' been read.
                        Dim del As New System.IO.FileInfo(GlDrive + "\TAXA" & mdiTax.GlCode & ".xml")
                        del.Delete()
                    End If

                End If

                DT_AM = Nothing : DTameX = Nothing
            ' BAL and PL open the same form modally. Any other Glrep value does nothing.
            Case "BAL"
                frmiTaxLink.ShowDialog()

            Case "PL"

                frmiTaxLink.ShowDialog()

        End Select

    End Sub
End Module
