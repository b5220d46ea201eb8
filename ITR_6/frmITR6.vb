' Builds an income tax return XML file for the current client code from a Jet database and a
' schema chosen by assessment year. Browse first calls GetDatabasePath, GetGlDrive and GetGlCode,
' then uses dataPath and Glcode to suggest a default file name built from the client's PAN.
' Generate uses the shared connection con to read the year, load the matching XSD into the DataSet
' ds, add a single ITR6 row and hand off to the fill routines. It then records the file name and
' reads the stored password, sets TempFile, TempITR and TempPass, hides this form and opens Form2.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports ADODB
Imports Microsoft.win32
Imports System.io
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmITR6
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdBrowse As System.Windows.Forms.Button
    Friend WithEvents txtXML As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cmdGenerate As System.Windows.Forms.Button
    Friend WithEvents SFD As System.Windows.Forms.SaveFileDialog
    Friend WithEvents OFD As System.Windows.Forms.OpenFileDialog
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmITR6))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdBrowse = New System.Windows.Forms.Button()
        Me.txtXML = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cmdGenerate = New System.Windows.Forms.Button()
        Me.SFD = New System.Windows.Forms.SaveFileDialog()
        Me.OFD = New System.Windows.Forms.OpenFileDialog()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.ComboBox1)
        Me.Panel1.Controls.Add(Me.cmdCancel)
        Me.Panel1.Controls.Add(Me.cmdBrowse)
        Me.Panel1.Controls.Add(Me.txtXML)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.cmdGenerate)
        Me.Panel1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(504, 80)
        Me.Panel1.TabIndex = 19
        '
        'ComboBox1
        '
        Me.ComboBox1.FormattingEnabled = True
        Me.ComboBox1.Location = New System.Drawing.Point(192, 30)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(121, 21)
        Me.ComboBox1.TabIndex = 17
        Me.ComboBox1.Visible = False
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
        'cmdBrowse
        '
        Me.cmdBrowse.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdBrowse.Location = New System.Drawing.Point(432, 16)
        Me.cmdBrowse.Name = "cmdBrowse"
        Me.cmdBrowse.Size = New System.Drawing.Size(59, 20)
        Me.cmdBrowse.TabIndex = 12
        Me.cmdBrowse.Text = "Browse"
        '
        'txtXML
        '
        Me.txtXML.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtXML.Location = New System.Drawing.Point(104, 16)
        Me.txtXML.Name = "txtXML"
        Me.txtXML.Size = New System.Drawing.Size(320, 20)
        Me.txtXML.TabIndex = 11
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
        'frmITR6
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(494, 75)
        Me.Controls.Add(Me.Panel1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmITR6"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ITR-6"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
#End Region

    ''' <summary>
    ''' Output XML path, taken from the save dialog or from the text box when Generate is clicked.
    ''' </summary>
    Private ClientPath As String
    Dim MainFlag As Integer

    ''' <summary>
    ''' DataSet whose tables come from the year's XSD, so the table and column names used later
    ''' depend on that schema.
    ''' </summary>
    Dim ds As New DataSet("ITR6")
    Dim FormITR6 As New DataTable
    Dim FormITR6_ROW As DataRow
    Dim fs As FileStream
    Dim OI14A As Boolean = False

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Wraps a parameterised ADO command; each extra value becomes one positional Unicode input
    ''' parameter, bound in order to the ? markers in sql.
    ''' </summary>
    Private Function NewSqlCommand(ByVal cn As ADODB.Connection, ByVal sql As String, ByVal ParamArray values() As String) As ADODB.Command
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = cn
        cmd.CommandText = sql
        For Each value As String In values
            ' Size is at least 1, so an empty value still gives ADO a valid parameter length.
            cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(value)), value))
        Next
        Return cmd
    End Function

    ''' <summary>
    ''' Looks up the client row by Glcode, opening and closing its own connection, and returns
    ''' "&lt;PAN&gt;_ITR6.xml", or plain "ITR6.xml" when no row matches; GLPAN is set only on a
    ''' match.
    ''' </summary>
    Private Function GetPanNo() As String
        Dim ConGl As ADODB.Connection
        Dim DsGl As ADODB.Recordset
        ConGl = New ADODB.Connection
        Dim strCon As String = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & dataPath & "\JALRIVIATempN.mdb;"

        ConGl.ConnectionString = strCon
        ConGl.Open()

        DsGl = New ADODB.Recordset
        DsGl.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        DsGl.Open(NewSqlCommand(ConGl, "select * from ret_1 where code = ?", Trim(Glcode)), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim Paths As String
        If DsGl.RecordCount > 0 Then
            ' Appending "" turns a Null PAN into an empty string, which would give "_ITR6.xml".
            Paths = Trim(DsGl.Fields("pan").Value & "") & "_ITR6.xml"
            GLPAN = Trim(DsGl.Fields("pan").Value & "")
        Else
            Paths = "ITR6.xml"
        End If
        DsGl.Close()
        ConGl.Close()
        Return Paths
    End Function

    Private Sub cmdBrowse_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdBrowse.Click
        GetDatabasePath()
        GetGlDrive()
        GetGlCode()

        SFD.Filter = "Xml Files(*.xml)|*.xml"
        SFD.DefaultExt = ".Xml"
        Dim inf As New clsIniFile
        inf.INIFileName = Application.StartupPath & "\Settings.ini"
        Dim dbPath As String = ""
        ' An empty XML setting leaves the suggested name with no folder, so the dialog starts
        ' wherever it defaults.
        dbPath = inf.GetValue("DBTYPE", "XML")
        inf = Nothing
        If dbPath <> "" Then
            ' Takes the last seven characters of Glcode as a subfolder name, e.g. a 10-character
            ' code gives Mid(code, 4), which is characters 4 to 10; Glcode needs at least seven
            ' characters or Mid gets a start below 1.
            dbPath &= "\" & Mid(Glcode, Len(Glcode) - 6)
            Dim x As New DirectoryInfo(dbPath)
            If Not x.Exists() Then
                x.Create()
            End If
            dbPath &= "\"
        End If
        SFD.FileName = dbPath & GetPanNo()

        ' ClientPath and the text box change only when the user confirms; Cancel keeps the earlier
        ' path.
        If SFD.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ClientPath = SFD.FileName
            txtXML.Text = Trim(ClientPath)
        End If

    End Sub


    Private Sub cmdGenerate_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdGenerate.Click

        If Trim(txtXML.Text) = "" Then
            MsgBox("Please select the XML File Path", MsgBoxStyle.Information, "XML Generator")
            txtXML.Focus()
            Exit Sub
        Else
            ' A path typed by hand is accepted without Browse.
            ClientPath = Trim(txtXML.Text)
            Cursor = Cursors.WaitCursor

            LoadData()

            ' LoadData must finish first, because Form2 works from TempFile, TempITR and TempPass.
            TempFile = ClientPath
            TempITR = "ITR-6"
            Me.Hide()
            Call New WindowsApplication1.Form2().Show()
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Uses the shared connection con and closes it in Finally even if a query or the XML build
    ''' fails.
    ''' </summary>
    Private Sub LoadData()

        Dim strConnectPath As String
        Dim Rs As Recordset

        strConnectPath = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & dataPath & "\JALRIVIATempN.mdb;"

        con.ConnectionString = strConnectPath
        con.Open()
        Try

        Rs = New Recordset
        Rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Rs.Open(NewSqlCommand(con, "select ASSYR from ret_1 where code = ?", Trim(Glcode)), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If Rs.RecordCount > 0 Then
            ' If no row matches, GlYear keeps whatever value it already had, and that value picks
            ' the schema.
            GlYear = Rs.Fields("ASSYR").Value
        End If
        Rs.Close()

        ' Runs after GlYear is read because the schema and fill routine depend on it.
        CreateForm2Xml()
        ' Delete then insert leaves one Table1 row per code holding the latest file name.
        NewSqlCommand(con, "delete from Table1 where code = ?", Trim(Glcode)).Execute()
        NewSqlCommand(con, "insert into table1 (code,filename) values (?,?)", Trim(Glcode), txtXML.Text).Execute()

        ' The same Recordset object is reused after Close for the password query.
        Rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Rs.Open(NewSqlCommand(con, "select pass from efile where code = ? and type = 'USER'", Trim(Glcode)), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If Rs.RecordCount > 0 Then
            TempPass = Rs.Fields("pass").Value
        End If
        Rs.Close()
        Finally
            con.Close()
        End Try


    End Sub

    ''' <summary>
    ''' Loads the schema for GlYear into ds, creates the single ITR6 row and dispatches to the fill
    ''' routine for that year's layout.
    ''' </summary>
    Private Sub CreateForm2Xml()


        If GlYear = "2007-08" Then
            ' Dropping the last five characters of dataPath moves up one folder, e.g.
            ' "C:\App\Data" becomes "C:\App", and eReturn is expected beside it.
            ds.ReadXmlSchema(VB.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ITR6s.xsd")

        ElseIf GlYear = "2008-09" Then
            ds.ReadXmlSchema(VB.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ITR6s08.xsd")
        ElseIf GlYear = "2009-10" Then
            ds.ReadXmlSchema(VB.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ITR6s09.xsd")
        ElseIf GlYear = "2010-11" Then
            ds.ReadXmlSchema(VB.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ITR6s10.xsd")
        ElseIf GlYear = "2011-12" Then
            ds.ReadXmlSchema(VB.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ITR6s11.xsd")
        ElseIf GlYear = "2012-13" Then
            ds.ReadXmlSchema(VB.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ITR6s12.xsd")
        ElseIf GlYear = "2013-14" Then
            ds.ReadXmlSchema(VB.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ITR6s13.xsd")
        ElseIf GlYear = "2014-15" Then
            ds.ReadXmlSchema(VB.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ITR-6_2014.xsd")
        ElseIf GlYear = "2015-16" Then
            ds.ReadXmlSchema(VB.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ITR-6_2015.xsd")
        ElseIf GlYear = "2016-17" Then
            ds.ReadXmlSchema(VB.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ITR-6_2016.xsd")
        ElseIf GlYear = "2017-18" Then
            ds.ReadXmlSchema(VB.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ITR-6_2017.xsd")
        ElseIf GlYear = "2018-19" Then
            ds.ReadXmlSchema(VB.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ITR-6_2018.xsd")
        ElseIf GlYear = "2019-20" Then
            ds.ReadXmlSchema(VB.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ITR-6_2019.xsd")
        Else
            ' Any year not listed above, including an empty one, falls through to the 2020 schema.
            ds.ReadXmlSchema(VB.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ITR-6_2020.xsd")

        End If


        FormITR6 = ds.Tables("ITR6")
        FormITR6_ROW = FormITR6.NewRow()
        ' The row gets ITR6_Id 1, a key that child tables defined in the schema can point to.
        FormITR6_ROW.Item("ITR6_Id") = Val("1")

        FormITR6.Rows.Add(FormITR6_ROW)

        ' The first four characters give the starting year, e.g. "2018-19" gives 2018, which uses
        ' FillMainForm, while "2019-20" gives 2019, which uses FillMainForm_2019.
        If Val(Mid(GlYear, 1, 4)) < 2019 Then

            FillMainForm()
        Else
            FillMainForm_2019()

        End If
    End Sub
End Class
