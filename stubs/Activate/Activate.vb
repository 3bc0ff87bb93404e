' Stand-in for Activate.exe, the maker's activation program, which is not part of this project.
' It only shows that it was started: one line with its name and the time, to standard output and
' appended to Activate.log beside itself. It activates nothing.
Imports System.IO

Module Activate
    Sub Main()
        Dim Line As String = "Activate.exe started at " & DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff")
        Console.WriteLine(Line)
        File.AppendAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Activate.log"), Line & Environment.NewLine)
    End Sub
End Module
