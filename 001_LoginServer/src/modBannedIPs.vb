Imports System.IO

Module modBannedIPs

    ''' <summary>
    ''' Reads BannedIPs.txt beside the server's settings, one "a.b.c.d" a line, into BannedIPs;
    ''' blank lines and lines starting with ";" are skipped, as in GameMasters.txt.
    ''' </summary>
    Sub LoadBannedIPs()
        If Not File.Exists("BannedIPs.txt") Then AddLog("Server", "BannedIPs.txt not found.") : Exit Sub
        Dim tReader As TextReader = File.OpenText("BannedIPs.txt")
        Dim Line As String = tReader.ReadLine
        Do While Not Line Is Nothing
            If Not Line.Trim = "" And Not Line.StartsWith(";") Then BannedIPs.Add(BannedIPs.Count, Line.Trim)
            Line = tReader.ReadLine
        Loop
        tReader.Close()
    End Sub

End Module
