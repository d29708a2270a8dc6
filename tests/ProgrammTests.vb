' Jobs 1 and 2: the program, run as its own process in a package folder, rewrites Setup.lst and starts setup.exe.
Public Class ProgrammTests
    <Theory>
    <InlineData(True, True)>
    <InlineData(False, True)>
    <InlineData(False, False)>
    Public Sub SchreibtNeueListeUndStartetSetup(mitSyswow64 As Boolean, leerzeileAmEnde As Boolean)
        Dim hier = AppDomain.CurrentDomain.BaseDirectory
        Dim paket = NeuerOrdner()
        For Each datei In {"Geburtstagesetup.exe", "setup.exe", "Setup.lst"}
            System.IO.File.Copy(System.IO.Path.Combine(hier, datei), System.IO.Path.Combine(paket, datei))
        Next
        Dim original = System.IO.File.ReadAllLines(System.IO.Path.Combine(hier, "Setup.lst"))
        If Not leerzeileAmEnde Then   ' the list ends right after its last File line
            original = original.Take(Array.FindLastIndex(original, Function(z) z <> "") + 1).ToArray()
            System.IO.File.WriteAllText(System.IO.Path.Combine(paket, "Setup.lst"), String.Join(vbCrLf, original))
        End If
        System.IO.File.WriteAllText(System.IO.Path.Combine(paket, "SETUP.LST.org"), "alt")
        Dim windir = System.IO.Path.Combine(paket, "Windows")
        Dim system32 = System.IO.Path.Combine(windir, "system32")
        MitVersion(system32, "MSCOMCTL.OCX", "6.0.81.69")    ' equal: left out
        MitVersion(system32, "COMDLG32.OCX", "6.1.97.82")    ' installed newer: left out
        MitVersion(system32, "MSSTDFMT.DLL", "6.0.81.5")     ' listed 6.0.88.4 is newer: kept
        MitVersion(system32, "Geburtstag.exe", "9.0.0.0")    ' $(AppPath): kept unchecked
        If mitSyswow64 Then
            MitVersion(System.IO.Path.Combine(windir, "syswow64"), "MSDATGRD.OCX", "6.0.88.4")   ' equal: left out
            MitVersion(System.IO.Path.Combine(windir, "syswow64"), "MSFLXGRD.OCX", "6.0.81.0")   ' listed newer: kept
        End If
        ' TABCTL32.OCX is in neither folder: kept

        Dim start As New ProcessStartInfo("mono", "Geburtstagesetup.exe") With {
            .WorkingDirectory = paket, .UseShellExecute = False, .RedirectStandardOutput = True}
        start.EnvironmentVariables("MONO_IOMAP") = "all"
        start.EnvironmentVariables("windir") = windir
        Dim ausgabe As String
        Using p = Process.Start(start)
            ausgabe = p.StandardOutput.ReadToEnd()   ' ends once setup.exe, which shares the output, has ended too
            p.WaitForExit()
        End Using

        Assert.Equal(original, System.IO.File.ReadAllLines(System.IO.Path.Combine(paket, "SETUP.LST.org")))
        Dim kopf = Array.IndexOf(original, "[Setup1 Files]")
        Dim erwartet As New List(Of String)(original.Take(kopf + 1))
        Dim behalten = If(mitSyswow64, {3, 5, 6, 7}, {3, 4, 5, 6, 7})
        For n = 1 To behalten.Length
            erwartet.Add("File" & n & Mid(original(kopf + behalten(n - 1)), 6))
        Next
        erwartet.Add("")
        erwartet.Add(";(c) by Hans Muster (www.muster.example)")
        Assert.Equal(erwartet, System.IO.File.ReadAllLines(System.IO.Path.Combine(paket, "SETUP.LST")))
        Assert.Equal("setup.exe (stand-in) reads SETUP.LST and would install:" & vbLf & "  MSSTDFMT.DLL" & vbLf &
                     If(mitSyswow64, "", "  MSDATGRD.OCX" & vbLf) & "  TABCTL32.OCX" & vbLf & "  MSFLXGRD.OCX" & vbLf & "  Geburtstag.exe" & vbLf, ausgabe)
    End Sub
End Class
