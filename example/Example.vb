' The library's example: a client program that checks for an update at its start.
' Usage: mono Example.exe UPDATE_ADDRESS   (for instance http://127.0.0.1:8000/)
Module Example
    Sub Main()
        Dim CommandLine As String = ""
        If BraraVel.AutoUpdate.Check(CommandLine, Environment.GetCommandLineArgs()(1), True) Then
            Console.WriteLine("Updating: the updater starts this program again.")
        Else
            Console.WriteLine("Command line: " & CommandLine)
        End If
    End Sub
End Module
