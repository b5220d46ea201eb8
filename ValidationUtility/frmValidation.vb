' A Windows Forms tool that checks a chosen XML file against XSD schemas. The user picks a form
' name and a year; once both are set, a schema path is found in the eReturn folder under the
' startup path. Validate builds a schema collection that holds a main schema, chosen by year and
' form, plus the user's schema. It then reads the whole XML file through a validating reader.
' Errors from the callback and from parse exceptions are appended to lsterr, and m_success decides
' the closing pass or fail line.
Imports System.IO
Imports System.Xml
Imports System.Xml.Schema


Public Class frmValidation
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Dim Dataset2 As System.Data.DataSet
    Dim GlDrive As String
    Dim GlXsd As String

    Private reader As XmlTextReader = Nothing
    Private vreader As XmlValidatingReader = Nothing

    ''' <summary>
    ''' Shared by CheckXMLValidity and ValidationCallBack: it is set to True at the start of each
    ''' run, and any reported error sets it to False.
    ''' </summary>
    Private m_success As Boolean = True

    <STAThread()> _
    Public Shared Sub Main()
        System.Windows.Forms.Application.Run(My.Forms.frmValidation)
    End Sub


    ''' <summary>
    ''' The reader calls this for each schema error and keeps reading, so several messages can pile
    ''' up in one run.
    ''' </summary>
    Public Sub ValidationCallBack(ByVal sender As Object, ByVal args As ValidationEventArgs)
        'Display validation error.
        m_success = False
        lsterr.Text = lsterr.Text & vbCrLf & "-->Validation error: " & args.Message
    End Sub
    ''' <summary>
    ''' The document is read to its end only to trigger validation; nothing that is read is kept.
    ''' </summary>
    Private Sub CheckXMLValidity(ByVal filename As String, ByVal xsc As XmlSchemaCollection)
        m_success = True

        lsterr.Text = Trim(lsterr.Text) & "# Validating XML file {0}... " & filename.ToString

        reader = New XmlTextReader(filename)
        vreader = New XmlValidatingReader(reader)
        ' Schemas come from the collection, and only local files are read: nothing outside is
        ' fetched. (Mono's reader ignores its schemas when it has no resolver at all.)
        vreader.XmlResolver = New LocalResolver

        'Add schema collection to the reader.
        vreader.Schemas.Add(xsc)
        AddHandler vreader.ValidationEventHandler, AddressOf ValidationCallBack

        'Read XML data.
        Try
            ' The empty body is intended: each Read advances the reader and raises validation
            ' events, and the loop stops at the end of the document.
            While vreader.Read()
            End While
        Catch ex As XmlException
            m_success = False
            lsterr.Text = lsterr.Text & vbCrLf & "-->Validation error: " & ex.Message
        Finally
            ' Closing in Finally releases the file even after a failure.
            vreader.Close()
        End Try

        lsterr.Text = lsterr.Text & vbCrLf & "# Validation finished. Validation {0} " & IIf(m_success, "successful", "failed")
    End Sub


    ''' <summary>Resolves local files only; any other address is refused.</summary>
    Private Class LocalResolver
        Inherits XmlUrlResolver
        ''' <summary>
        ''' For example, a file URI has IsFile true and goes to the base resolver, while an http
        ''' address throws; during reading, that exception reaches the XmlException handler in
        ''' CheckXMLValidity.
        ''' </summary>
        Public Overrides Function GetEntity(ByVal absoluteUri As Uri, ByVal role As String, ByVal ofObjectToReturn As Type) As Object
            If absoluteUri.IsFile Then Return MyBase.GetEntity(absoluteUri, role, ofObjectToReturn)
            Throw New XmlException("Not fetched: " & absoluteUri.ToString())
        End Function
    End Class

    Private Sub cmdBrowse1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowse1.Click
        OFD.Filter = "XML Schema File(*.xsd)|*.xsd"
        ' Seeds the dialog with the current schema path so it opens at that file.
        OFD.FileName = txtSchema.Text
        If OFD.ShowDialog() = Windows.Forms.DialogResult.OK Then
            txtSchema.Text = Trim(OFD.FileName.ToString)
        End If
    End Sub

    Private Sub cmdBrowse2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowse2.Click
        OFD.Filter = "XML File(*.xml)|*.xml"
        If OFD.ShowDialog() = Windows.Forms.DialogResult.OK Then
            txtXML.Text = Trim(OFD.FileName.ToString)
        End If
    End Sub

    Private Sub cmdValidate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdValidate.Click
        Dim xsc As XmlSchemaCollection
        ' The checks run in order: form, year, schema, XML file. The first empty one shows a
        ' message, takes focus and returns without validating.
        If cboName.SelectedIndex < 0 Then
            MsgBox("Please select Form name", MsgBoxStyle.Information, "XML Validator")
            cboName.Focus()
            Exit Sub
        End If

        If cboYr.SelectedIndex < 0 Then
            MsgBox("Please select Assessment Year.", MsgBoxStyle.Information, "XML Validator")
            cboYr.Focus()
            Exit Sub
        End If

        If Trim(txtSchema.Text) = "" Then
            MsgBox("Please select schema file name", MsgBoxStyle.Information, "XML Validator")
            txtSchema.Focus()
            Exit Sub
        End If

        If Trim(txtXML.Text) = "" Then
            MsgBox("Please select XML file name", MsgBoxStyle.Information, "XML Validator")
            txtXML.Focus()
            Exit Sub
        End If

        lsterr.Text = ""
        xsc = New XmlSchemaCollection()
        ' ITR5 and ITR6 use the corporate main schema and the other forms use ITRMain; the first
        ' listed year uses the unsuffixed files, and any other year uses the 08 files.
        If cboYr.Text = "2007-2008" Then
            If cboName.Text.Trim = "ITR5" Or cboName.Text.Trim = "ITR6" Then
                xsc.Add("http://incometaxindiaefiling.gov.in/main", System.Windows.Forms.Application.StartupPath & "\" & "eReturn\CorpITRMain.xsd")
            Else
                xsc.Add("http://incometaxindiaefiling.gov.in/main", System.Windows.Forms.Application.StartupPath & "\" & "eReturn\ITRMain.xsd")
            End If
        Else
            If cboName.Text.Trim = "ITR5" Or cboName.Text.Trim = "ITR6" Then
                xsc.Add("http://incometaxindiaefiling.gov.in/main", System.Windows.Forms.Application.StartupPath & "\" & "eReturn\CorpITRMain08.xsd")
            Else
                xsc.Add("http://incometaxindiaefiling.gov.in/main", System.Windows.Forms.Application.StartupPath & "\" & "eReturn\ITRMain08.xsd")
            End If
        End If
        ' The user's schema is registered under the base namespace with the trimmed form name
        ' appended, so ITR3 gives a namespace ending in /ITR3.
        xsc.Add("http://incometaxindiaefiling.gov.in/" & cboName.Text.Trim, Trim(txtSchema.Text))

        CheckXMLValidity(Trim(txtXML.Text), xsc)
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    Private Sub txtXML_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtXML.KeyPress
        ' Discarding every key press stops typing in the path box, so it changes only through the
        ' browse button or the schema search.
        e.Handled = True
    End Sub

    Private Sub txtSchema_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtSchema.KeyPress
        e.Handled = True
    End Sub

    Private Sub frmValidation_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
    End Sub

    ''' <summary>
    ''' Returns the first file in eReturn, in GetFiles order, whose name contains the form name,
    ''' ignoring case. For the second year "s08" is appended, so ITR2 matches a name containing
    ''' ITR2s08. It returns an empty string when the folder is missing or nothing matches, which
    ''' clears txtSchema.
    ''' </summary>
    Private Function SearchSchemaName(ByVal frmName As String) As String
        If cboYr.Text = "2008-2009" Then
            frmName = frmName & "s08"
        End If
        Dim fullpath As String = ""
        Dim path As String = System.Windows.Forms.Application.StartupPath & "\" & "eReturn"
        Dim di As New DirectoryInfo(path)
        If di.Exists Then
            Dim fiArr As FileInfo() = di.GetFiles
            For Each fri As FileInfo In fiArr
                If InStr(fri.Name, frmName, CompareMethod.Text) <> 0 Then
                    fullpath = fri.FullName
                    Exit For
                End If
            Next
        End If
        SearchSchemaName = fullpath
    End Function

    Private Sub cboName_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboName.SelectedIndexChanged
        ' The year must come first because the schema search depends on it. Resetting the
        ' selection raises this event again, and that second call does nothing because both
        ' conditions are then false.
        If cboYr.SelectedIndex < 0 AndAlso cboName.SelectedIndex > -1 Then
            MsgBox("Please select Assessment Year.", MsgBoxStyle.Information, "XML Validator")
            cboName.SelectedIndex = -1
            cboYr.Focus()
            Exit Sub
        End If
        If cboName.SelectedIndex > -1 Then
            txtSchema.Text = SearchSchemaName(Trim(cboName.Text))
        End If
    End Sub

    Private Sub frmValidation_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        cboName.Items.Clear()
        ' The exact item texts matter, because cmdValidate_Click compares them with "ITR5" and
        ' "ITR6" and with the year text.
        cboName.Items.Add("ITR1") : cboName.Items.Add("ITR2") : cboName.Items.Add("ITR3") : cboName.Items.Add("ITR4")
        cboName.Items.Add("ITR5") : cboName.Items.Add("ITR6")

        cboYr.Items.Clear()
        cboYr.Items.Add("2007-2008") : cboYr.Items.Add("2008-2009")
    End Sub

    Private Sub cboYr_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboYr.SelectedIndexChanged
        If cboYr.SelectedIndex < 0 Then Exit Sub
        ' Changing the year reruns the form handler, so the schema path is searched again with the
        ' new year's suffix; with no form selected it does nothing.
        cboName_SelectedIndexChanged(sender, e)
    End Sub
End Class
