' Stand-in for the tax site's challan pages that 002's Form2 opens (the site is fixed in its code and this
' machine has no Internet). A small HTTP server on 127.0.0.1 that serves, under /etaxnew/: the challan
' list (tdsnontds.jsp, each challan a link whose id is its number), the form of challan 281 with a captcha,
' and its answer page, which checks the captcha and shows the "Full Name" held for the submitted TAN in a
' records file (lines "TAN|Full Name"); an unknown TAN gets no such row, a wrong captcha the form again.
' The pages are XHTML, as the browser engine stand-in reads them. It ends when process PARENT has ended.
'   TanSite.exe PORT RECORDS PARENT
Module TanSite
    Private ReadOnly captchas As New Dictionary(Of String, String)
    Private ReadOnly rnd As New Random

    Sub Main(ByVal args() As String)
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://127.0.0.1:" & args(0) & "/")
        Try
            listener.Start()
        Catch ex As HttpListenerException
            Console.Error.WriteLine("TanSite: port " & args(0) & ": " & ex.Message)
            Return
        End Try
        Dim parent As String = "/proc/" & args(2) & "/cmdline"
        Dim watch As New Threading.Timer(
            Sub()
                If Not File.Exists(parent) OrElse File.ReadAllText(parent) = "" Then Environment.Exit(0)
            End Sub, Nothing, 1000, 1000)
        Do
            Dim ctx As HttpListenerContext = listener.GetContext()
            Dim bytes() As Byte = Text.Encoding.UTF8.GetBytes(Answer(ctx.Request, args(1)))
            ctx.Response.ContentType = "text/html; charset=utf-8"
            ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
            ctx.Response.Close()
        Loop
    End Sub

    Private Function Answer(ByVal request As HttpListenerRequest, ByVal records As String) As String
        Dim fields As Dictionary(Of String, String) = FormFields(request)
        Select Case Path.GetFileName(request.Url.AbsolutePath).ToLowerInvariant()
            Case "tdsnontds.jsp"
                Return Page("e-payment : Pay Taxes Online", "<p>Select the challan</p><table>" &
                    "<tr><td><a id=""280"" href=""challan280.jsp"">CHALLAN NO./ITNS 280</a></td><td>Income Tax on companies and others</td></tr>" &
                    "<tr><td><a id=""281"" href=""challan281.jsp"">CHALLAN NO./ITNS 281</a></td><td>Tax deducted or collected at source</td></tr>" &
                    "<tr><td><a id=""282"" href=""challan282.jsp"">CHALLAN NO./ITNS 282</a></td><td>Gift, wealth and other direct taxes</td></tr></table>")
            Case "challan281.jsp"
                Return ChallanForm("", fields)
            Case "challan281_submit.jsp"
                Dim code As String = Nothing
                If Not captchas.TryGetValue(Value(fields, "captchaId"), code) OrElse Not String.Equals(code, Value(fields, "captcha").Trim(), StringComparison.OrdinalIgnoreCase) Then
                    Console.WriteLine("wrong captcha")
                    Return ChallanForm("<p>Please enter the characters shown in the image.</p>", fields)
                End If
                captchas.Remove(Value(fields, "captchaId"))
                Dim tan As String = Value(fields, "TAN").Trim()
                Dim name As String = Nothing
                For Each line As String In File.ReadAllLines(records)
                    Dim bar As Integer = line.IndexOf("|"c)
                    If bar > 0 AndAlso String.Equals(line.Substring(0, bar).Trim(), tan, StringComparison.OrdinalIgnoreCase) Then name = line.Substring(bar + 1).Trim()
                Next
                Console.WriteLine("TAN " & tan & ": " & If(name, "no record"))
                Dim rows As String = "<tr><td>TAN</td><td>" & Escape(tan) & "</td></tr>"
                If name IsNot Nothing Then rows &= "<tr><td>Full Name</td><td>" & Escape(name) & "</td></tr>"
                rows &= "<tr><td>Assessment Year</td><td>" & Escape(Value(fields, "AssessYear")) & "</td></tr>" &
                    "<tr><td>Nature of Payment</td><td>" & Escape(Value(fields, "NaturePayment")) & "</td></tr>"
                Return Page("Challan 281 : Confirm", If(name Is Nothing, "<p>Invalid TAN: it is not in the records.</p>", "<p>Please confirm the details.</p>") & "<table>" & rows & "</table>")
        End Select
        Return Page("Not available", "<p>This page is not available.</p>")
    End Function

    ''' <summary>The challan 281 form with a new captcha; the fields keep the values sent with it.</summary>
    Private Function ChallanForm(ByVal message As String, ByVal fields As Dictionary(Of String, String)) As String
        Dim id As String = Guid.NewGuid().ToString("N")
        Dim code As String = ""
        For i As Integer = 1 To 5
            code &= "ABCDEFGHJKLMNPQRSTUVWXYZ23456789"(rnd.Next(32))
        Next
        captchas(id) = code
        Console.WriteLine("captcha " & code)
        Return Page("Challan 281", message &
            "<form name=""challan"" action=""challan281_submit.jsp"" method=""post""><input type=""hidden"" name=""captchaId"" value=""" & id & """/><table>" &
            "<tr><td>Tax Applicable</td><td>" & Radio(fields, "MajorHead", "0020") & "(0020) Company Deductees " & Radio(fields, "MajorHead", "0021") & "(0021) Non-Company Deductees</td></tr>" &
            "<tr><td>Type of Payment</td><td>" & Radio(fields, "MinorHead", "200") & "(200) Payable by Taxpayer " & Radio(fields, "MinorHead", "400") & "(400) Regular Assessment</td></tr>" &
            "<tr><td>TAN</td><td>" & Input(fields, "TAN") & "</td></tr>" &
            "<tr><td>Name</td><td>" & Input(fields, "Name") & "</td></tr>" &
            "<tr><td>Town/City/District</td><td>" & Input(fields, "Add_Line5") & "</td></tr>" &
            "<tr><td>State</td><td>" & List(fields, "Add_State", "Select", "Andhra Pradesh", "Bihar", "Delhi", "Gujarat", "Karnataka", "Maharashtra", "Tamil Nadu") & "</td></tr>" &
            "<tr><td>PIN</td><td>" & Input(fields, "Add_PIN") & "</td></tr>" &
            "<tr><td>Assessment Year</td><td>" & List(fields, "AssessYear", "Select", "2008-09", "2009-10", "2010-11") & "</td></tr>" &
            "<tr><td>Nature of Payment</td><td>" & List(fields, "NaturePayment", "Select", "192 Salary", "193 Interest on securities", "194A Interest other than on securities", "194C Contractors", "194J Professional fees") & "</td></tr>" &
            "<tr><td>Bank</td><td>" & List(fields, "BankName_c", "Select", "Allahabad Bank", "Andhra Bank", "Bank of Baroda", "Bank of India", "Canara Bank", "Corporation Bank") & "</td></tr></table>" &
            "<div style=""position:absolute;left:11px;top:950px;width:142px;height:44px;font-size:26px"">" & code & "</div>" &
            "<input type=""text"" name=""captcha"" autofocus=""autofocus"" style=""position:absolute;left:11px;top:1005px;width:142px;height:24px""/>" &
            "<input type=""submit"" value=""Proceed""/></form>")
    End Function

    Private Function Input(ByVal fields As Dictionary(Of String, String), ByVal name As String) As String
        Return "<input type=""text"" name=""" & name & """ value=""" & Escape(Value(fields, name)) & """/>"
    End Function

    Private Function Radio(ByVal fields As Dictionary(Of String, String), ByVal name As String, ByVal choice As String) As String
        Return "<input type=""radio"" name=""" & name & """ value=""" & choice & """" & If(Value(fields, name) = choice, " checked=""checked""", "") & "/>"
    End Function

    ''' <summary>A select whose first option has the value "" and the others their text.</summary>
    Private Function List(ByVal fields As Dictionary(Of String, String), ByVal name As String, ByVal ParamArray options() As String) As String
        Dim html As String = "<select name=""" & name & """>"
        For i As Integer = 0 To options.Length - 1
            Dim choice As String = If(i = 0, "", options(i))
            html &= "<option value=""" & Escape(choice) & """" & If(i > 0 AndAlso Value(fields, name) = choice, " selected=""selected""", "") & ">" & Escape(options(i)) & "</option>"
        Next
        Return html & "</select>"
    End Function

    Private Function Page(ByVal title As String, ByVal body As String) As String
        Return "<html><head><title>" & title & "</title></head><body>" & body & "</body></html>"
    End Function

    Private Function Escape(ByVal text As String) As String
        Return Security.SecurityElement.Escape(text)
    End Function

    Private Function Value(ByVal fields As Dictionary(Of String, String), ByVal name As String) As String
        Return If(fields.ContainsKey(name), fields(name), "")
    End Function

    ''' <summary>The fields of the query and of a form's body (application/x-www-form-urlencoded).</summary>
    Private Function FormFields(ByVal request As HttpListenerRequest) As Dictionary(Of String, String)
        Dim data As String = request.Url.Query.TrimStart("?"c)
        If request.HasEntityBody Then
            Using reader As New StreamReader(request.InputStream)
                data &= "&" & reader.ReadToEnd()
            End Using
        End If
        Dim result As New Dictionary(Of String, String)
        For Each pair As String In data.Split("&"c)
            Dim eq As Integer = pair.IndexOf("="c)
            If eq > 0 Then result(Uri.UnescapeDataString(pair.Substring(0, eq).Replace("+", " "))) = Uri.UnescapeDataString(pair.Substring(eq + 1).Replace("+", " "))
        Next
        Return result
    End Function
End Module
