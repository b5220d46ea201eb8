Module mdiTax
    ''' <summary>
    ''' These connections are shared module-wide. Each MDB_Connection function below opens one of
    ''' them, and other code then passes that connection to queries. CnnTemp must be open before
    ''' GetCompanyDetails runs.
    ''' </summary>
    Public CnnTemp As New Odbc.OdbcConnection
    Public CnnComp As New Odbc.OdbcConnection
    Public CnnTax As New Odbc.OdbcConnection
    Public CnnBal As New Odbc.OdbcConnection

    ''' <summary>
    ''' These globals start as empty strings. Apart from iTaxcode, GetCompanyDetails overwrites
    ''' them, and SpInc, from the Main table.
    ''' </summary>
    Public iTaxcode As String = ""
    Public Glrep As String = ""
    Public Glcompany As String = ""
    Public GlServer As String = ""
    Public GlClient As String = ""
    Public Glyear As String = ""
    Public GlCode As String = ""
    Public Glstatus As String = ""
    Public SpInc As Double
    Public rs_AM As New VallavexTable
#Region "Connection MDB"
    ''' <summary>
    ''' Returns True only when this call opened CnnTemp. If CnnTemp is already open, it returns
    ''' False without touching the connection string. On a failure it shows the exception text and
    ''' also returns False.
    ''' </summary>
    Public Function MDB_Connection3() As Boolean

        ' The database folder comes from GlDrive here, while the other three functions use
        ' GLiTaxPath.
        Dim sConnB As String = "DBQ=" & GlDrive & "\iTaxAM.mdb;DefaultDir=" & GlDrive & ";" & _
                "Driver={Microsoft Access Driver (*.mdb)};DriverId=25;FIL=MS Access;" & _
                "FILEDSN=" & GlDrive & "\Temp11.dsn;MaxBufferSize=2048;MaxScanRows=8;" & _
                "PageTimeout=5;PWD=YOUR_DB_PASSWORD;" & _
                "SafeTransactions=0;Threads=3;UID=admin;UserCommitSync=Yes;"
        Try
            If CnnTemp.State <> ConnectionState.Open Then
                CnnTemp.ConnectionString = sConnB
                CnnTemp.Open()
                Return True
            End If
        Catch oErr As Exception
            MsgBox("[" & oErr.ToString & "]" & vbCrLf & " Error in MDB Connection.", MsgBoxStyle.Critical, GlJALRIVIATitle & ":- Information")
        End Try
        Return False
    End Function
    Public Function MDB_Connection4() As Boolean

        Dim sConnT As String = "DBQ=" & GLiTaxPath & "\Company.mdb;DefaultDir=" & GLiTaxPath & ";" & _
               "Driver={Microsoft Access Driver (*.mdb)};DriverId=25;FIL=MS Access;" & _
               "FILEDSN=" & GLiTaxPath & "\Temp12.dsn;MaxBufferSize=2048;MaxScanRows=8;" & _
               "PageTimeout=5;PWD=YOUR_DB_PASSWORD;" & _
               "SafeTransactions=0;Threads=3;UID=admin;UserCommitSync=Yes;"
        Try
            ' The connection string is assigned before the state check. An open connection
            ' therefore gets the assignment too, and then the function returns False instead of
            ' True.
            CnnComp.ConnectionString = sConnT
            If CnnComp.State <> ConnectionState.Open Then
                CnnComp.Open()
                Return True
            End If
        Catch oErr As Exception
            MsgBox("[" & oErr.ToString & "]" & vbCrLf & " Error in MDB Connection.", MsgBoxStyle.Critical, GlJALRIVIATitle & ":- Information")
        End Try
        Return False


    End Function
    Public Function MDB_Connection5() As Boolean

        Dim sConnT As String = "DBQ=" & GLiTaxPath & "\Balance.mdb;DefaultDir=" & GLiTaxPath & ";" & _
               "Driver={Microsoft Access Driver (*.mdb)};DriverId=25;FIL=MS Access;" & _
               "FILEDSN=" & GLiTaxPath & "\Temp13.dsn;MaxBufferSize=2048;MaxScanRows=8;" & _
               "PageTimeout=5;PWD=YOUR_DB_PASSWORD;" & _
               "SafeTransactions=0;Threads=3;UID=admin;UserCommitSync=Yes;"
        Try
            ' CnnBal follows the same order as CnnComp: set the string, open only if not already
            ' open, and report True only on a fresh open.
            CnnBal.ConnectionString = sConnT
            If CnnBal.State <> ConnectionState.Open Then
                CnnBal.Open()
                Return True
            End If
        Catch oErr As Exception
            MsgBox("[" & oErr.ToString & "]" & vbCrLf & " Error in MDB Connection.", MsgBoxStyle.Critical, GlJALRIVIATitle & ":- Information")
        End Try
        Return False


    End Function
    Public Function MDB_Connection6() As Boolean

        Dim sConnT As String = "DBQ=" & GLiTaxPath & "\tax.mdb;DefaultDir=" & GLiTaxPath & ";" & _
               "Driver={Microsoft Access Driver (*.mdb)};DriverId=25;FIL=MS Access;" & _
               "FILEDSN=" & GLiTaxPath & "\Temp11.dsn;MaxBufferSize=2048;MaxScanRows=8;" & _
               "PageTimeout=5;PWD=YOUR_DB_PASSWORD;" & _
               "SafeTransactions=0;Threads=3;UID=admin;UserCommitSync=Yes;"
        Try
            ' CnnTax targets tax.mdb but names the same Temp11.dsn file as CnnTemp.
            CnnTax.ConnectionString = sConnT
            If CnnTax.State <> ConnectionState.Open Then
                CnnTax.Open()
                Return True
            End If
        Catch oErr As Exception
            MsgBox("[" & oErr.ToString & "]" & vbCrLf & " Error in MDB Connection.", MsgBoxStyle.Critical, GlJALRIVIATitle & ":- Information")
        End Try
        Return False


    End Function

#End Region

    Public Sub GetCompanyDetails()
        Dim rs As Odbc.OdbcDataReader = Nothing
        ' Reads from CnnTemp, so MDB_Connection3 must have succeeded first. ExecuteReader is
        ' expected to set rs, since rs starts as Nothing and is read straight after.
        ExecuteReader("Select Glyear,Glcode,Glrep,Glcompany,GlServer,GlClient,Glstatus,SpInc from Main", rs, CnnTemp)
        ' Each row overwrites the globals, so with several rows the last row's values stay. With
        ' no rows, the earlier values are kept.
        While rs.Read
            ' Appending "" turns a DBNull field into an empty string before Trim.
            GlCode = Trim(rs("Glcode") & "")
            Glrep = Trim(rs("Glrep") & "")
            Glcompany = Trim(rs("Glcompany") & "")
            GlServer = Trim(rs("GlServer") & "")
            GlClient = Trim(rs("GlClient") & "")
            Glstatus = Trim(rs("Glstatus") & "")
            ' Val returns 0 when the text has no leading number, so a null SpInc becomes 0.
            SpInc = Val(rs("SpInc") & "")
            Glyear = Trim(rs("Glyear") & "")
        End While
        rs.Close()
        rs = Nothing
    End Sub

    ''' <summary>
    ''' Sets up rs_AM's schema with a Double key column iTaxNo and a String column iTaxValue. Rows
    ''' using these names can only be added after this runs.
    ''' </summary>
    Public Sub CreateXSD_Tree2()
        rs_AM.Columns.Add("iTaxNo", System.Type.GetType("System.Double"))
        rs_AM.Columns.Add("iTaxValue", System.Type.GetType("System.String"))
    End Sub

End Module
