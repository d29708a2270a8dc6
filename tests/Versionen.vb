' Writes a small DLL whose FileVersionInfo reads back the given version.
Module Versionen
    ''' <summary>
    ''' Builds an empty assembly saved as ordner\name, so any file name works, and returns its full
    ''' path.
    ''' </summary>
    Function MitVersion(ordner As String, name As String, version As String) As String
        System.IO.Directory.CreateDirectory(ordner)
        ' The GUID name keeps assemblies from repeated calls in one AppDomain apart; Save access
        ' only writes the file.
        Dim ab = AppDomain.CurrentDomain.DefineDynamicAssembly(New AssemblyName("v" & Guid.NewGuid().ToString("N")), AssemblyBuilderAccess.Save, ordner)
        ab.SetCustomAttribute(New CustomAttributeBuilder(GetType(AssemblyFileVersionAttribute).GetConstructor({GetType(String)}), New Object() {version}))
        ab.DefineDynamicModule(name, name)
        ' Builds the Win32 version resource from the assembly's attributes, which FileVersionInfo
        ' reads back.
        ab.DefineVersionInfoResource()
        ab.Save(name)
        Return System.IO.Path.Combine(ordner, name)
    End Function

    ''' <summary>
    ''' Each call gives a new, unique temp folder, so tests never share files.
    ''' </summary>
    Function NeuerOrdner() As String
        Dim ordner = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "gs" & Guid.NewGuid().ToString("N"))
        System.IO.Directory.CreateDirectory(ordner)
        Return ordner
    End Function
End Module

Public Class VersionspruefungTests
    ' The installed file is 2.3.4.5; each pair decides at one part, the later parts pointing the other way.
    <Theory>
    <InlineData("2.3.4.5", 0)>
    <InlineData("3.0.0.0", 2)>
    <InlineData("1.9.9.9", 1)>
    <InlineData("2.4.0.0", 2)>
    <InlineData("2.2.9.9", 1)>
    <InlineData("2.3.5.0", 2)>
    <InlineData("2.3.3.9", 1)>
    <InlineData("2.3.4.6", 2)>
    <InlineData("2.3.4.4", 1)>
    Public Sub BeideVergleichenTeilFuerTeil(gelistet As String, erwartet As Integer)
        Dim ordner = NeuerOrdner()
        Dim datei = MitVersion(ordner, "MSCOMCTL.OCX", "2.3.4.5")
        Assert.Equal(erwartet, versionscheckmv(gelistet, "6/24/98 12:00:00 AM", datei))
        ' The same listed version, written into a setup subfolder, must give the same result as
        ' the string.
        Assert.Equal(erwartet, versionscheck(MitVersion(System.IO.Path.Combine(ordner, "setup"), "MSCOMCTL.OCX", gelistet), datei))
    End Sub

    <Fact>
    Public Sub FehlendeSystemdateiErgibtDrei()
        Dim ordner = NeuerOrdner()
        Dim setupdatei = MitVersion(ordner, "A.DLL", "1.0.0.0")
        ' Both checks must return 3 when the installed file is absent.
        Assert.Equal(3, versionscheckmv("1.0.0.0", "", System.IO.Path.Combine(ordner, "FEHLT.DLL")))
        Assert.Equal(3, versionscheck(setupdatei, System.IO.Path.Combine(ordner, "FEHLT.DLL")))
    End Sub
End Class
