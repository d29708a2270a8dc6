' Stand-in for setup.exe, the VB6 setup program of the package: a host program that is not rebuilt.
' Started in place of setup.exe, it reads the SETUP.LST in its current folder and prints the files
' of its [Setup1 Files] list that it would install. It installs nothing.
Module Setup
    Sub Main()
        Dim abschnitt As String = ""
        Console.WriteLine("setup.exe (stand-in) reads SETUP.LST and would install:")
        For Each zeile As String In System.IO.File.ReadAllLines("SETUP.LST")
            If zeile.StartsWith("[") Then
                abschnitt = zeile
            ElseIf abschnitt = "[Setup1 Files]" AndAlso zeile.StartsWith("File") Then
                Console.WriteLine("  " & Split(Mid(zeile, InStr(zeile, "=@") + 2), ",")(0))
            End If
        Next
    End Sub
End Module
