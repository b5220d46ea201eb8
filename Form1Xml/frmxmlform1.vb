' A fixed dialog form that works out file locations beside the executable, reads a drive root and
' a code value from text files, and loads table definitions from an XML schema while a database
' connection is open. GetDatabasePath sets dataPath, and LoadData and CreateForm1Xml both depend
' on it, so GetDatabasePath must run first. GetGlDrive sets GlDrive, which GetGlCode reads, so
' GetGlDrive must run before it. LoadData opens the connection, runs CreateForm1Xml, and closes
' the connection in a Finally block even when building throws. CreateForm1Xml reads the schema
' into ds, takes two of its tables, then hands control to FillMainForm.
Imports ADODB
Imports System.IO
Partial Public Class frmxmlform1
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Public Sub New()
		MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer. 
    'Do not modify it using the code editor.
    Friend WithEvents tmr As System.Windows.Forms.Timer
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents SFD As System.Windows.Forms.SaveFileDialog
    Friend WithEvents cmdGenerate As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtXML As System.Windows.Forms.TextBox
    Friend WithEvents cmdBrowse2 As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmxmlform1))
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdBrowse2 = New System.Windows.Forms.Button
        Me.txtXML = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.cmdGenerate = New System.Windows.Forms.Button
        Me.SFD = New System.Windows.Forms.SaveFileDialog
        Me.tmr = New System.Windows.Forms.Timer(Me.components)
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.AddRange(New System.Windows.Forms.Control() {Me.cmdCancel, Me.cmdBrowse2, Me.txtXML, Me.Label3, Me.cmdGenerate})
        Me.Panel1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(504, 80)
        Me.Panel1.TabIndex = 18
        '
        'cmdCancel
        '
        Me.cmdCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.Location = New System.Drawing.Point(432, 48)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(59, 20)
        Me.cmdCancel.TabIndex = 14
        Me.cmdCancel.Text = "Cancel"
        '
        'cmdBrowse2
        '
        Me.cmdBrowse2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdBrowse2.Location = New System.Drawing.Point(432, 16)
        Me.cmdBrowse2.Name = "cmdBrowse2"
        Me.cmdBrowse2.Size = New System.Drawing.Size(59, 20)
        Me.cmdBrowse2.TabIndex = 12
        Me.cmdBrowse2.Text = "Browse"
        '
        'txtXML
        '
        Me.txtXML.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtXML.Location = New System.Drawing.Point(104, 16)
        Me.txtXML.Name = "txtXML"
        Me.txtXML.Size = New System.Drawing.Size(320, 20)
        Me.txtXML.TabIndex = 11
        Me.txtXML.Text = ""
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(8, 16)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(91, 16)
        Me.Label3.TabIndex = 9
        Me.Label3.Text = "XML File Name"
        '
        'cmdGenerate
        '
        Me.cmdGenerate.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdGenerate.Location = New System.Drawing.Point(365, 48)
        Me.cmdGenerate.Name = "cmdGenerate"
        Me.cmdGenerate.Size = New System.Drawing.Size(59, 20)
        Me.cmdGenerate.TabIndex = 13
        Me.cmdGenerate.Text = "Generate"
        '
        'SFD
        '
        Me.SFD.FileName = "doc1"
        '
        'tmr
        '
        Me.tmr.Enabled = True
        Me.tmr.Interval = 500
        '
        'frmxmlform1
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(496, 77)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.Panel1})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmxmlform1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Xml Generator: Form 1"
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region
#Region " Private Data Member "
    ''' <summary>
    ''' Set by GetDatabasePath to the Data folder under the startup path, with no trailing
    ''' backslash.
    ''' </summary>
    Private dataPath As String
    Private MainFlag As Integer
    Private Glcode As String
    Private NatureNo As Integer
    Private ds As DataSet = New DataSet("FormPatterns")
    Private GlDrive As String
    Private ClientPath As String
    Private con As Connection = New ADODB.Connection
    Private clsObj As New FillDetails
    Private retFlag As Integer
    ''' <summary>
    ''' The icons load from the startup folder when the form is constructed, so a missing icon file
    ''' makes construction throw.
    ''' </summary>
    Private icon3 As System.Drawing.Icon = New System.Drawing.Icon(Application.StartupPath + "\xml2.ico")
    Private icon4 As System.Drawing.Icon = New System.Drawing.Icon(Application.StartupPath + "\xml3.ico")
    Private icon2 As System.Drawing.Icon = New System.Drawing.Icon(Application.StartupPath + "\xml4.ico")
    Private icon1 As System.Drawing.Icon = New System.Drawing.Icon(Application.StartupPath + "\xml.ico")
    'Datatable Form No.1
    Private Form1T As DataTable = New DataTable()
    Private Form1TR As DataRow
    'Datatable Form No.P
    Private FormP As DataTable = New DataTable()
    Private FormPR As DataRow
    'Datatable OtherInfo
    Private OtherInfoT As DataTable = New DataTable()
    Private OIRow As DataRow
    'Datatable Annex_ETDS_Tax3
    Private ATAXD As DataTable = New DataTable()
    Private ATAXDR As DataRow
    Dim tempRelation As DataRelation
    Dim fs As FileStream
    Dim S16Flag As Integer
    Dim ADFlag As Integer
    Dim SLFlag As Integer
    Dim NextStr As String
    Dim totspecial As Double
#End Region

    Private Sub GetDatabasePath()
        Dim strPath As String = Application.StartupPath
        ' A separator is added only when missing, so a root startup path such as C:\ gives C:\Data
        ' rather than C:\\Data.
        If Strings.Right(strPath, 1) <> "\" Then
            strPath += "\"
        End If
        dataPath = strPath + "Data"
    End Sub

    Private Sub GetGlDrive()
        Dim existsFlag As Boolean = True
        Dim fInfo As FileInfo
        Dim strPath As String = Application.StartupPath
        If Strings.Right(strPath, 1) <> "\" Then
            strPath += "\"
        End If
        strPath += "Drive.txt"
        fInfo = New FileInfo(strPath)
        If fInfo.Exists = existsFlag Then
            Dim fsRead As FileStream = New FileStream(strPath, FileMode.Open)
            Dim sReader As StreamReader = New StreamReader(fsRead)
            ' Reading runs to the end of the file, so GlDrive keeps only the last line. An empty
            ' file leaves GlDrive as it was, Nothing on a first call, and the check below then
            ' turns it into "\".
            While sReader.Peek() > -1
                GlDrive = sReader.ReadLine()
            End While
            sReader.Close()
        Else
            GlDrive = "C:\"
        End If
        If Strings.Right(GlDrive, 1) <> "\" Then
            GlDrive += "\"
        End If
    End Sub

    Private Sub GetGlCode()
        Dim existsFlag As Boolean = True
        Dim fInfo As FileInfo
        ' This relies on GlDrive ending in a backslash, which GetGlDrive ensures, so D: from
        ' Drive.txt gives D:\itax.net.
        Dim strPath As String = GlDrive + "itax.net"
        fInfo = New FileInfo(strPath)
        If fInfo.Exists = existsFlag Then
            Dim fsRead As FileStream = New FileStream(strPath, FileMode.Open)
            Dim sReader As StreamReader = New StreamReader(fsRead)
            ' Only the last line is kept, and an empty file leaves Glcode unchanged.
            While sReader.Peek() > -1
                Glcode = sReader.ReadLine()
            End While
            sReader.Close()
        Else
            Glcode = ""
        End If
    End Sub

    Private Sub LoadData()
        Dim strCon As String = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" + dataPath + "\JALRIVIATempN.mdb;"
        con.ConnectionString = strCon
        ' The connection opens before the Try, so if opening fails the error propagates without
        ' Close being called.
        con.Open("", "", "", -1)
        Try
            CreateForm1Xml()
        Finally
            con.Close()
        End Try
    End Sub

    Private Sub CreateForm1Xml()
        ' Dropping the last five characters removes the \Data that GetDatabasePath appended, so
        ' C:\App\Data becomes C:\App and the path becomes C:\App\eReturn\Form1.xsd.
        ds.ReadXmlSchema(Strings.Left(dataPath, Len(dataPath) - 5) + "\eReturn\Form1.xsd")
        ' A lookup by name returns Nothing when the schema has no such table, and the result
        ' replaces the empty DataTables created at field initialisation.
        FormP = ds.Tables("formpatterns")
        Form1T = ds.Tables("formno1")
        FillMainForm()
    End Sub
End Class
