Imports System.IO
Imports System.Threading
Imports NUnit.Framework

''' <summary>What the job tests share: the suite's folders, its databases, and running a program
''' with the README's start command and answering it from outside (xdotool) as a person would.</summary>
Public Module Suite
    Public ReadOnly Root As String = Path.GetFullPath(Path.Combine(TestContext.CurrentContext.TestDirectory, "..", ".."))
    Public ReadOnly Bin As String = Path.Combine(Root, "bin")

    ''' <summary>A new empty folder for one test's data.</summary>
    Public Function NewDir(name As String) As String
        Dim d = Path.Combine(Path.GetTempPath(), "suite-tests", name.ToLower()) ' typed into dialogs: xdotool types no capitals
        If Directory.Exists(d) Then Directory.Delete(d, True)
        Directory.CreateDirectory(d)
        Return d
    End Function

    ''' <summary>Runs a command and returns what it printed; fails the test on a non-zero exit unless check is False.</summary>
    Public Function Run(file As String, args As String, Optional input As String = Nothing, Optional check As Boolean = True) As String
        Dim psi As New ProcessStartInfo(file, args) With {.UseShellExecute = False, .RedirectStandardOutput = True,
            .RedirectStandardError = True, .RedirectStandardInput = input IsNot Nothing}
        Using p = Process.Start(psi)
            If input IsNot Nothing Then p.StandardInput.Write(input) : p.StandardInput.Close()
            Dim err = p.StandardError.ReadToEndAsync()
            Dim out = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            If check AndAlso p.ExitCode <> 0 Then Assert.Fail(file & " " & args & ": " & err.Result & out)
            Return out
        End Using
    End Function

    ''' <summary>Makes the empty database Name.mdb (stubs/db/Name.sql) in dir and fills it with sql.</summary>
    Public Function MakeDb(dir As String, name As String, Optional sql As String = "") As String
        Run(Path.Combine(Root, "stubs", "db", "makedb.sh"), """" & dir & """ " & name)
        Dim file = Path.Combine(dir, name & ".mdb")
        If sql <> "" Then Query(file, sql)
        Return file
    End Function

    ''' <summary>Runs SQL on an SQLite database and returns its rows, one a line, columns joined by |.</summary>
    Public Function Query(file As String, sql As String) As String
        Return Run("sqlite3", """" & file & """", sql).Replace(vbCr, "").Trim()
    End Function

    ''' <summary>Starts a program with the README's start command.</summary>
    Public Function Start(name As String, Optional args As String = "") As Process
        Dim psi As New ProcessStartInfo(Path.Combine(Root, "start.sh"), name & " " & args) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        Dim p = Process.Start(psi)
        p.BeginOutputReadLine() : p.BeginErrorReadLine()
        Return p
    End Function

    ''' <summary>Waits for a window whose title matches (xdotool search --name) and returns its id.</summary>
    Public Function WaitWindow(title As String, Optional seconds As Integer = 60) As String
        Dim until = Now.AddSeconds(seconds)
        Do
            Dim psi As New ProcessStartInfo("xdotool", "search --onlyvisible --name """ & title & """") With {
                .UseShellExecute = False, .RedirectStandardOutput = True}
            Using p = Process.Start(psi)
                Dim ids = p.StandardOutput.ReadToEnd().Trim()
                p.WaitForExit()
                If ids <> "" Then Return ids.Split(ControlChars.Lf).First()
            End Using
            If Now > until Then Assert.Fail("no window """ & title & """")
            Thread.Sleep(300)
        Loop
    End Function

    ''' <summary>Sends keys to a window (xdotool key names, e.g. "Return"). There is no window manager
    ''' under Xvfb, so windows are not activated: the keys go to the window's focused control.</summary>
    Public Sub Keys(window As String, ParamArray keyNames() As String)
        Run("xdotool", "key --window " & window & " --delay 100 " & String.Join(" ", keyNames))
    End Sub

    ''' <summary>Types text into the focused field of a window.</summary>
    Public Sub TypeText(window As String, text As String)
        Run("xdotool", "type --window " & window & " --delay 30 """ & text & """")
    End Sub

    ''' <summary>Clicks at x,y inside a window, as a person would with the mouse.</summary>
    Public Sub Click(window As String, x As Integer, y As Integer)
        Run("xdotool", "mousemove --window " & window & " " & x & " " & y & " click 1")
        Thread.Sleep(300)
    End Sub

    ''' <summary>Clicks the visible button with this caption (Mono gives each control an X window named by its text).</summary>
    Public Sub ClickButton(caption As String)
        Click(WaitWindow("^" & caption & "$"), 8, 8)
    End Sub

    ''' <summary>Clicks into a text field at x,y, selects all of it, copies it and returns the text.</summary>
    Public Function ReadText(window As String, x As Integer, y As Integer) As String
        Click(window, x, y)
        Keys(window, "ctrl+a", "ctrl+c")
        Thread.Sleep(300)
        Return Run("xclip", "-o -selection clipboard")
    End Function

    ''' <summary>Answers Mono's Open/Save file dialog with a path.</summary>
    Public Sub AnswerFileDialog(title As String, file As String)
        Dim d = WaitWindow("^" & title & "$")
        Thread.Sleep(500)
        TypeText(d, file)
        Run("xdotool", "key --window " & d & " Return", check:=False)   ' the dialog is gone before the key is let go
        Thread.Sleep(500)
    End Sub

    ''' <summary>Waits for a started program to end and returns its exit code; kills it on time-out.</summary>
    Public Function WaitExit(p As Process, Optional seconds As Integer = 60) As Integer
        If Not p.WaitForExit(seconds * 1000) Then
            Try : p.Kill() : Catch : End Try
            Assert.Fail("the program did not end")
        End If
        Return p.ExitCode
    End Function
End Module

''' <summary>Leaves bin/ as the tests found it: after the run, the files the tests wrote there (Drive.txt, the ini
''' files, the client databases in Data, the digest file) are put back as they were, and those they added removed.</summary>
<SetUpFixture>
Public Class BinAsFound
    Private Shared ReadOnly Written As String() = {"Drive.txt", "Settings.ini", "AMitax.ini", "TempITR.ini", "Data"}
    Private ReadOnly kept As New Dictionary(Of String, Byte())

    <OneTimeSetUp>
    Public Sub Keep()
        For Each f In Directory.GetFiles(Bin, "*", SearchOption.AllDirectories)
            kept(f) = If(Written.Any(Function(w) f.StartsWith(Path.Combine(Bin, w))), File.ReadAllBytes(f), Nothing)
        Next
    End Sub

    <OneTimeTearDown>
    Public Sub PutBack()
        For Each f In Directory.GetFiles(Bin, "*", SearchOption.AllDirectories)
            If Not kept.ContainsKey(f) Then File.Delete(f)
        Next
        For Each f In kept.Keys.Where(Function(k) kept(k) IsNot Nothing)
            File.WriteAllBytes(f, kept(f))
        Next
        Dim data = Path.Combine(Bin, "Data")
        If Directory.Exists(data) AndAlso Not kept.Keys.Any(Function(k) k.StartsWith(data)) Then Directory.Delete(data)
    End Sub
End Class
