Module versionspruefung
    ''' <summary>
    ''' Returns 3 if the system file is missing, 2 if the setup file is newer, 1 if the system file
    ''' is newer and 0 if both are equal. Parts are compared from major to private.
    ''' </summary>
    Public Function versionscheck(ByVal setupdatei As String, ByVal systemdatei As String) As Integer
        Dim vip, wvip As System.Diagnostics.FileVersionInfo
        If System.IO.File.Exists(systemdatei) = False Then
            '    Datei fehlt
            versionscheck = 3
            Exit Function
        End If
        vip = System.Diagnostics.FileVersionInfo.GetVersionInfo(setupdatei)
        wvip = System.Diagnostics.FileVersionInfo.GetVersionInfo(systemdatei)
        With vip
            If .FileMajorPart > wvip.FileMajorPart Then
                versionscheck = 2
                Exit Function
            ElseIf .FileMajorPart < wvip.FileMajorPart Then
                '    wvip ist neuer
                versionscheck = 1
                Exit Function
            ElseIf .FileMinorPart > wvip.FileMinorPart Then
                versionscheck = 2
                Exit Function
            ElseIf .FileMinorPart < wvip.FileMinorPart Then
                '    wvip ist neuer
                versionscheck = 1
                Exit Function
            ElseIf .FileBuildPart > wvip.FileBuildPart Then
                versionscheck = 2
                Exit Function
            ElseIf .FileBuildPart < wvip.FileBuildPart Then
                '    wvip ist neuer
                versionscheck = 1
                Exit Function
            ElseIf .FilePrivatePart > wvip.FilePrivatePart Then
                versionscheck = 2
                Exit Function
            ElseIf .FilePrivatePart < wvip.FilePrivatePart Then
                '    wvip ist neuer
                versionscheck = 1
                Exit Function
            End If
            '    Beide Versionen sind gleich
            versionscheck = 0
        End With
    End Function
    Public Function versionscheckmv(ByVal vers As String, ByVal datum As String, ByVal systemdatei As String) As Integer
        Dim vergl(4) As String
        Dim wvip As System.Diagnostics.FileVersionInfo
        If System.IO.File.Exists(systemdatei) = False Then
            '    Datei fehlt
            versionscheckmv = 3
            Exit Function
        End If
        ' Split replaces the array, so its declared size does not limit the parts.
        vergl = Split(vers, ".")
        wvip = System.Diagnostics.FileVersionInfo.GetVersionInfo(systemdatei)
        With wvip
            ' The listed version must have at least four numeric parts split by ".", otherwise
            ' vergl(3) or CLng fails.
            If .FileMajorPart < CLng(vergl(0)) Then
                versionscheckmv = 2
                Exit Function
            ElseIf .FileMajorPart > CLng(vergl(0)) Then
                '    wvip ist neuer
                versionscheckmv = 1
                Exit Function
            ElseIf .FileMinorPart < CLng(vergl(1)) Then
                versionscheckmv = 2
                Exit Function
            ElseIf .FileMinorPart > CLng(vergl(1)) Then
                '    wvip ist neuer
                versionscheckmv = 1
                Exit Function
            ElseIf .FileBuildPart < CLng(vergl(2)) Then
                versionscheckmv = 2
                Exit Function
            ElseIf .FileBuildPart > CLng(vergl(2)) Then
                '    wvip ist neuer
                versionscheckmv = 1
                Exit Function
            ElseIf .FilePrivatePart < CLng(vergl(3)) Then
                versionscheckmv = 2
                Exit Function
            ElseIf .FilePrivatePart > CLng(vergl(3)) Then
                '    wvip ist neuer
                versionscheckmv = 1
                Exit Function
            End If
            '    Beide Versionen sind gleich
            versionscheckmv = 0
        End With
    End Function
End Module
Public Class Form1
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Konstruktor des Windows Form-Designer erforderlich.
        InitializeComponent()

    End Sub

    Dim setuppfad As String, sdatei As String
    Dim apppfad As String
    Dim windir As String
    Dim i As Long, j As Long
    Dim pos As Long
    Dim itxt, itxta(10) As String
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Hide()
        pos = 1
        apppfad = System.Windows.Forms.Application.StartupPath
        apppfad = apppfad & IIf(Strings.Right(apppfad, 1) <> "\", "\", "")

        Dim setuplstorg As String
        setuplstorg = apppfad & "SETUP.LST.org"
        ' Rename fails if the target exists, so an old copy is deleted first.
        If System.IO.File.Exists(setuplstorg) Then Kill(setuplstorg)


        Rename(apppfad & "Setup.lst", setuplstorg)
        '    Datei öffnen um neues Setup.lst zu schreiben
        j = FreeFile()
        FileOpen(j, apppfad & "SETUP.LST", OpenMode.Output)
        i = FreeFile()
        FileOpen(i, setuplstorg, OpenMode.Input)
        Dim txt As String
        '    Alte Setup.lst lesen und in die neue schreiben, bis File 1 erreicht ist
        Do Until EOF(i)
            txt = LineInput(i)
            If Mid(txt, 1, 14) = "[Setup1 Files]" Then Exit Do
            PrintLine(j, txt)
        Loop
        windir = Environ("windir") & "\"
        '    Erste Datei-Zeile lesen und feststellen, ob es auf unserem Rechner eine Datei dieses Namens gibt
        PrintLine(j, "[Setup1 Files]")
        txt = LineInput(i)

        Do

            ' AppPath lines are always kept and only renumbered, without a version check.
            If InStr(txt, "AppPath", CompareMethod.Text) > 0 Then
                out(txt)
            Else
                itxt = txt
                schreibe()
            End If
            If EOF(i) Then txt = "" Else txt = LineInput(i)
        Loop Until Mid(txt, 1, 4) <> "File"
        PrintLine(j, "")
        PrintLine(j, ";(c) by Hans Muster (www.muster.example)")
        ' Both files are closed before setup.exe starts, so it reads the complete new list.
        FileClose(i)
        FileClose(j)
        Shell(apppfad & "setup.exe", AppWinStyle.NormalFocus)
        End
    End Sub
    Sub schreibe()
        itxta = Split(itxt, ",")
        sdatei = Mid(itxta(0), InStr(itxta(0), "=@", CompareMethod.Text) + 2, 200)
        If Dir(windir & "system32\" & sdatei) <> "" Then
            '    Datei gefunden
            If versionscheckmv(itxta(6), itxta(4), windir & "system32\" & sdatei) > 1 Then
                out(itxt)
            End If
        Else
            If Dir(windir & "syswow64", FileAttribute.Directory) <> "" Then
                ' A missing file in syswow64 returns 3, which also passes the > 1 test and keeps
                ' the line.
                If versionscheckmv(itxta(6), itxta(4), windir & "syswow64\" & sdatei) > 1 Then
                    out(itxt)
                End If
            Else
                out(itxt)
            End If
        End If
    End Sub
    Public Sub out(ByVal zeile As String)
        Dim ind As Integer
        ind = InStr(zeile, "=", CompareMethod.Text)
        Dim txt As String
        ' Str puts a leading blank before a positive number, which Trim strips. With pos = 3,
        ' "File7=@a.dll,..." becomes "File3=@a.dll,...".
        txt = "File" & Trim(Str(pos)) & Mid(zeile, ind, 400)
        PrintLine(j, txt)
        pos = pos + 1

    End Sub
End Class
