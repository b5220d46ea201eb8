''' <summary>The program's start: PrivoZa's ModMain.main, which shows frmBS for a BAL or PL run.</summary>
Module Program
    <STAThread()>
    Sub Main()
        frmiTaxLink.LinkForm = New frmBS
        ModMain.main()
    End Sub
End Module
