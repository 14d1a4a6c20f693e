' Stand-in for the programs that WebUpdate_B starts when it closes: the main program (Xam10B_S.exe), the database
' rebuild (RebuildDB.exe) and a downloaded update program. Copied under those names, it adds a line with its own
' file name and its arguments to started.txt beside it, and ends.

Public Module MainProgram
    Public Sub Main(ByVal args() As String)
        Dim sExe As String = Environment.GetCommandLineArgs()(0)
        File.AppendAllText(Path.Combine(Path.GetDirectoryName(Path.GetFullPath(sExe)), "started.txt"), _
            Trim(Path.GetFileName(sExe) & " " & String.Join(" ", args)) & vbLf)
    End Sub
End Module
