''' <summary>
''' Drives an embedded browser through a multi-step web form and reports a name read back from the
''' result page. Form2_Load shows a value read from an ini file in Label2 and opens the form page.
''' WB1_DocumentCompleted then treats each finished page load as the next step: the first load
''' clicks element "281", the second fills the inputs and selects, and any later load searches the
''' table rows for a result. FirstRun and FirstRun1 carry that step state between events. GetGlDrive
''' sets GLDrive, the folder where the ini file is found.
''' </summary>
Public Class Form2

    ''' <summary>
    ''' FirstRun marks the first page load and FirstRun1 the second. Both False means any later
    ''' load.
    ''' </summary>
    Dim FirstRun As Boolean = False
    Dim FirstRun1 As Boolean = False
    ''' <summary>
    ''' This is the folder for itaxsite.ini, always ending in a backslash once GetGlDrive has run.
    ''' </summary>
    Private GLDrive As String = "C:\"
    Dim FR As Boolean = False
    ''' <summary>
    ''' Sets GLDrive from Drive.txt in the startup folder. If the file is missing, it falls back to
    ''' "C:\".
    ''' </summary>
    Private Sub GetGlDrive()
        Dim MyPath As String

        MyPath = Application.StartupPath


        ' For example, "C:\App" becomes "C:\App\Drive.txt", while a path already ending in "\" is
        ' not changed.
        If Microsoft.VisualBasic.Right(MyPath, 1) <> "\" Then MyPath = MyPath & "\"
        MyPath = MyPath & "Drive.txt"

        Dim fi As IO.FileInfo = New  _
        IO.FileInfo(MyPath)

        If fi.Exists = True Then

            Dim fs As IO.FileStream
            fs = New IO.FileStream(MyPath, IO.FileMode.Open)

            Dim sr As IO.StreamReader
            sr = New IO.StreamReader(fs)

            ' Only the last line read is kept. An empty file leaves GLDrive at its previous value.
            Do While (sr.Peek > -1) 'start reading until end
                GLDrive = sr.ReadLine()
            Loop

            sr.Close() 'close the stream reader
        Else
            GLDrive = "C:\"
        End If
        ' A file line such as "D:" becomes "D:\", so the ini path becomes "D:\itaxsite.ini".
        If Microsoft.VisualBasic.Right(GLDrive, 1) <> "\" Then GLDrive = GLDrive & "\"
    End Sub
    Private Sub Form2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load


        ' This is set before navigating so the first DocumentCompleted takes the click branch.
        FirstRun = True

        Dim IE3 As SHDocVw.InternetExplorerClass
        IE3 = New SHDocVw.InternetExplorerClass ' create a new browser object.

        Dim ieOld As SHDocVw.IWebBrowserApp, ieNew As SHDocVw.IWebBrowserApp
        ieOld = IE3
        ieNew = IE3
        IE3.Quit()
        '' =================GET TAN =============================
        GetGlDrive()
        Dim MyIni As clsIniFile = New clsIniFile

        MyIni.INIFileName = GLDrive & "itaxsite.ini"

        ' Reads the value under key TAN in section CHALLAN.
        Label2.Text = MyIni.GetValue("CHALLAN", "TAN")


        Dim SA3 As String
        SA3 = "https://onlineservices.tin.nsdl.com/etaxnew/tdsnontds.jsp"
        Me.WB1.Navigate(SA3)


    End Sub

    Private Sub WB1_DocumentCompleted(ByVal sender As System.Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles WB1.DocumentCompleted

        Dim D As HtmlDocument
        ' Only one branch runs per page load, so the order of loads decides each action.
        If (FirstRun) Then
            FirstRun = False
            FirstRun1 = True
            D = WB1.Document
            Dim BB As HtmlElement
            ' If the page has no element with this id, BB is Nothing and no click is raised.
            BB = D.GetElementById("281")
            If BB IsNot Nothing Then
                BB.RaiseEvent("OnClick")
            End If
            ' The browser is shown only after the first page has loaded.
            WB1.Visible = True

        ElseIf (FirstRun1) Then
            FirstRun1 = False

            D = WB1.Document
            ' Drive.txt is read again here, so the ini folder is taken fresh for this step.
            GetGlDrive()
            Dim MyIni As clsIniFile = New clsIniFile

            MyIni.INIFileName = GLDrive & "itaxsite.ini"
            Dim el As HtmlElementCollection = WB1.Document.GetElementsByTagName("input")
            For Each elHe As HtmlElement In el
                ' Every input is tested against all rules. Radio buttons are matched on both name
                ' and value.
                If (elHe.GetAttribute("name").Equals("MajorHead") And elHe.GetAttribute("value").Equals("0021")) Then
                    elHe.SetAttribute("checked", "Checked")
                End If
                If (elHe.GetAttribute("name").Equals("MinorHead") And elHe.GetAttribute("value").Equals("200")) Then
                    elHe.SetAttribute("checked", "Checked")
                End If
                If (elHe.GetAttribute("name").Equals("TAN")) Then
                    elHe.SetAttribute("value", MyIni.GetValue("CHALLAN", "TAN"))
                End If
                If (elHe.GetAttribute("name").Equals("Add_Line5")) Then
                    elHe.SetAttribute("value", "Sampletown")
                End If
                If (elHe.GetAttribute("name").Equals("Add_PIN")) Then
                    elHe.SetAttribute("value", "100001")
                End If
                If (elHe.GetAttribute("name").Equals("Name")) Then
                    elHe.SetAttribute("value", "Name")
                End If

            Next
            el = WB1.Document.GetElementsByTagName("select")
            For Each elHe As HtmlElement In el
                If (elHe.GetAttribute("name").Equals("AssessYear")) Then
                    ' A select's selected index counts from zero, so 1 chooses the second option.
                    elHe.SetAttribute("selectedindex", 1)
                End If
                If (elHe.GetAttribute("name").Equals("Add_State")) Then
                    elHe.SetAttribute("selectedindex", 2)
                End If
                If (elHe.GetAttribute("name").Equals("BankName_c")) Then
                    elHe.SetAttribute("selectedindex", 5)
                End If
                If (elHe.GetAttribute("name").Equals("NaturePayment")) Then
                    elHe.SetAttribute("selectedindex", 3)
                End If
            Next

        Else
            ' This branch runs on every load after the second.
            D = WB1.Document

            Dim CollFNP As HtmlElementCollection
            CollFNP = WB1.Document.GetElementsByTagName("TR")
            Dim CollFNPHe As HtmlElement
            For Each CollFNPHe In CollFNP
                ' InStr with CompareMethod.Text ignores case, and a result above 0 means the text
                ' was found.
                If (InStr(CollFNPHe.InnerText, "Full", CompareMethod.Text) > 0) Then
                    WB1.Visible = False

                    ' Mid from position 10 drops the first nine characters. For example, "Full
                    ' Name ABC" yields " ABC". End then stops the whole application.
                    MsgBox("Name for the Given TAN as per IT Records is : " & Mid(CollFNPHe.InnerText, 10), MsgBoxStyle.Information, "Northwind TAN Verification")
                    End
                    Exit For
                End If

            Next
        End If
    End Sub 'end of sub
    ''' <summary>
    ''' Ends the application at once without closing the form first.
    ''' </summary>
    Private Sub ButEnd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButEnd.Click
        End
    End Sub

    Private Sub PictureBox3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox3.Click

    End Sub

    Private Sub Label1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label1.Click

    End Sub
End Class
