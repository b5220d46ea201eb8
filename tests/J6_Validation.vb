Imports System.IO
Imports NUnit.Framework

''' <summary>J6: the validator checks a return XML against the main schema and the form schema found in
''' eReturn, and lists what is wrong.</summary>
<TestFixture, Category("J6")>
Public Class J6_Validation
    Const FormSchema As String = "<?xml version=""1.0""?>" &
        "<xs:schema xmlns:xs=""http://www.w3.org/2001/XMLSchema"" targetNamespace=""http://incometaxindiaefiling.gov.in/ITR1"" elementFormDefault=""qualified"">" &
        "<xs:element name=""ITR1""><xs:complexType><xs:sequence>" &
        "<xs:element name=""PAN""><xs:simpleType><xs:restriction base=""xs:string""><xs:pattern value=""[A-Z]{5}[0-9]{4}[A-Z]""/></xs:restriction></xs:simpleType></xs:element>" &
        "<xs:element name=""Income"" type=""xs:nonNegativeInteger""/></xs:sequence></xs:complexType></xs:element></xs:schema>"
    Const Return1 As String = "<?xml version=""1.0""?><ITRETURN:ITR xmlns:ITRETURN=""http://incometaxindiaefiling.gov.in/main"" " &
        "xmlns:ITR1=""http://incometaxindiaefiling.gov.in/ITR1""><ITR1:ITR1><ITR1:PAN>{0}</ITR1:PAN><ITR1:Income>{1}</ITR1:Income></ITR1:ITR1></ITRETURN:ITR>"

    ''' <summary>The error list fills the lower half of the form.</summary>
    Private Function ReadErrors(w As String) As String
        Dim size = Run("xdotool", "getwindowgeometry " & w).Split(ControlChars.Lf).First(Function(l) l.Contains("Geometry")).Split(":"c)(1).Trim().Split("x"c)
        Return ReadText(w, CInt(size(0)) \ 2, CInt(size(1)) * 3 \ 4)
    End Function

    <Test>
    Public Sub ValidReturnIsSuccessfulAndWrongOneListsItsErrors()
        Dim dir = NewDir("J6")
        Dim schema = Path.Combine(Bin, "eReturn", "ITR1s_J6.xsd")
        File.WriteAllText(schema, FormSchema)
        File.WriteAllText(Path.Combine(dir, "good.xml"), String.Format(Return1, "ABCDE1234F", "1000"))
        File.WriteAllText(Path.Combine(dir, "bad.xml"), String.Format(Return1, "abc", "-5"))
        Dim p = Start("ValidationUtility")
        Try
            Dim w = WaitWindow("Validation Utility")
            Keys(w, "Down", "Tab", "Down")         ' year 2007-2008, form ITR1: the schema is looked up
            ClickButton("Browse") : AnswerFileDialog("Open", Path.Combine(dir, "good.xml"))
            ClickButton("Validate")
            Dim text = ReadErrors(w)
            StringAssert.Contains("successful", text)
            StringAssert.DoesNotContain("Validation error", text)

            ClickButton("Browse") : AnswerFileDialog("Open", Path.Combine(dir, "bad.xml"))
            ClickButton("Validate")
            text = ReadErrors(w)
            Assert.AreEqual(2, text.Split({"-->Validation error"}, StringSplitOptions.None).Length - 1, text)
            StringAssert.Contains("failed", text)

            File.WriteAllText(Path.Combine(dir, "broken.xml"), "<ITRETURN:ITR>")   ' not well-formed
            ClickButton("Browse") : AnswerFileDialog("Open", Path.Combine(dir, "broken.xml"))
            ClickButton("Validate")
            StringAssert.Contains("failed", ReadErrors(w))
            ClickButton("Cancel")
            Assert.AreEqual(0, WaitExit(p))
        Finally
            If Not p.HasExited Then p.Kill()
            File.Delete(schema)
        End Try
    End Sub
End Class
