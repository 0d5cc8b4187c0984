' Stand-in for the Remote Control Server program that the updater installs and starts.
' It prints which build it is, and writes the same line to a .log file of its own name beside itself.
Imports System.IO

Module Program
    Sub Main()
#If BETA Then
        Dim build = "beta"
#Else
        Dim build = "stable"
#End If
        Dim line = "Remote Control Server stand-in, " & build & " build, started"
        Console.WriteLine(line)
        File.WriteAllText(Path.ChangeExtension(Reflection.Assembly.GetExecutingAssembly().Location, "log"), line)
    End Sub
End Module
