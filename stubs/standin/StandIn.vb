' Plain stand-in for the main program brisavex.exe and the browser IEXPLORE.EXE:
' prints its file name, FileVersion and arguments and appends that line to standin.log in the working folder.
Imports System.IO
Module StandIn
    Sub Main(ByVal args() As String)
        Dim exe As String = Reflection.Assembly.GetEntryAssembly().Location
        Dim line As String = Path.GetFileName(exe) & " " & FileVersionInfo.GetVersionInfo(exe).FileVersion & " " & String.Join(" ", args)
        Console.WriteLine(line)
        File.AppendAllText("standin.log", line & Environment.NewLine)
    End Sub
End Module
