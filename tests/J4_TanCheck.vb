Imports System.Collections.Concurrent
Imports System.IO
Imports System.Threading
Imports NUnit.Framework

''' <summary>J4: Form2 takes the TAN from itaxsite.ini (folder named by Drive.txt) to the tax site's challan
''' 281 form (the site stand-in), the user types the captcha and presses Enter, and the name the site holds
''' for that TAN is shown; then the program ends.</summary>
<TestFixture, Category("J4")>
Public Class J4_TanCheck
    <Test>
    Public Sub TheNameOnRecordForTheIniTanIsShown()
        Dim dir = NewDir("J4")
        File.WriteAllText(Path.Combine(dir, "itaxsite.ini"), "[CHALLAN]" & vbCrLf & "TAN=PNEX54321K" & vbCrLf)
        Dim records = Path.Combine(dir, "records.txt")
        File.WriteAllText(records, "DELS12345A|OTHER TRADERS LIMITED" & vbLf & "PNEX54321K|TEST BROTHERS" & vbLf)
        File.WriteAllText(Path.Combine(Bin, "Drive.txt"), "C:\old" & vbCrLf & dir)     ' the last line names the folder
        Environment.SetEnvironmentVariable("TANSITE_RECORDS", records)
        ' The site stand-in writes to the start command's output what it serves: the test reads the
        ' captcha there, where a person reads it in the form's window.
        Dim served As New BlockingCollection(Of String)
        Dim p = Start("WindowsApplication1")
        AddHandler p.OutputDataReceived, Sub(s, e) If e.Data IsNot Nothing Then served.Add(e.Data)
        Try
            Dim w = WaitWindow("Check TAN")
            NextLine(served, "captcha ") : Thread.Sleep(1500)          ' the form is filled and shown
            TypeText(w, "WRONG") : Keys(w, "Return")                    ' the site asks again; Form2 waits
            Dim captcha = NextLine(served, "captcha ") : Thread.Sleep(1500)
            TypeText(w, captcha) : Keys(w, "Return")
            ' The message as a person reads it: Ctrl+C copies a message box's text.
            Dim msg = WaitWindow("Northwind TAN Verification") : Thread.Sleep(500)
            Keys(msg, "ctrl+c") : Thread.Sleep(300)
            StringAssert.IsMatch("\nName for the Given TAN as per IT Records is : \s*TEST BROTHERS\n",
                                 Run("xclip", "-o -selection clipboard").Replace(vbCr, ""))
            ' OK ends the program (End) before the key is let go, so xdotool may find the window gone.
            Run("xdotool", "key --window " & msg & " Return", check:=False)
            Assert.AreEqual(0, WaitExit(p))
        Finally
            If Not p.HasExited Then p.Kill()
            Environment.SetEnvironmentVariable("TANSITE_RECORDS", Nothing)
        End Try
    End Sub

    ''' <summary>The next line the program's output gives that starts with start (a captcha: what follows).</summary>
    Private Shared Function NextLine(lines As BlockingCollection(Of String), start As String) As String
        Dim line As String = Nothing
        Do
            If Not lines.TryTake(line, 30000) Then Assert.Fail("no """ & start & """ in the output")
        Loop Until line.StartsWith(start)
        Return If(start = "captcha ", line.Substring(start.Length), line)
    End Function
End Class
