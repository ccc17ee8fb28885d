' Stand-in for the updater program that AutoUpdate.Check downloads (autoupdate.udp) and starts as
' autoupdate.exe: the real updater is a separate program that can't be had, and this one installs
' nothing. It takes Check's command line "program path|update path|a|b|marker|command line" and, as
' the updater does when it is done, starts the program again with its command line and the marker.
Module AutoUpdater
    Sub Main()
        Dim Fields() As String = Split(Command(), "|", 6)
        Process.Start(Fields(0), Fields(5) & " " & Fields(4))
    End Sub
End Module
