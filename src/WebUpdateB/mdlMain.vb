Namespace WebUpdateB
Public Module mdlMain
    'プログラムの開始（WebUpdate_B.exe [silent] [[8桁]]）
    Public Sub Main()
        ' Runs frmWebUpdate's message loop; the program ends when that form closes.
        Application.Run(New frmWebUpdate())
    End Sub
End Module
End Namespace
