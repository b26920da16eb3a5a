Option Strict On
Option Explicit On
Option Infer Off

Imports MiraRex.Utilities.Collections

Public Class FileExtensionCollection
    Inherits UniquePropertyItemsCollection(Of String, FileExtension)

    Public Sub New(ByVal checkChanges As Boolean)
        MyBase.New(checkChanges, UniqueItemsCheckMode.Strict)
    End Sub

    Public Function Add(ByVal [extension] As String) As FileExtension
        Dim item As New FileExtension([extension])
        MyBase.Add(item)
        Return item
    End Function

    Public Shared Function CreateDangerousExtensionList() As FileExtensionCollection
        Dim result As New FileExtensionCollection(False)
        With result
            .Add("ade") 'Access-Projekterweiterung 
            .Add("ace") 'Accelerator-Datei 
            .Add("adp") 'Microsoft Access-Projekt 
            .Add("ani") 'Animierte Maus Cursor 
            .Add("app") 'Anwendungsdatei 
            .Add("applet") 'Windows Systemsteuerungsprogramm 
            .Add("asp") 'Microsoft Active Server-Seite 
            .Add("aspx") 'Microsoft Active Server-Seite 
            .Add("bas") 'Visual Basic Quellcode Datei 
            .Add("bat") 'Batch-Datei 
            .Add("cer") 'Zertifikat Datei 
            .Add("chm") 'Kompilierte HTML Hilfe Datei 
            .Add("cmd") 'MS-DOS Stapelverarbeitungsdatei 
            .Add("com") 'MS-DOS Befehlsdatei 
            .Add("cpl") 'Windows Systemsteuerungsdatei 
            .Add("crt") 'Sicherheitszertifikat 
            .Add("csh") 'Visual C Shell Skriptdatei 
            .Add("dll") 'Bibliotheksdatei 
            .Add("exe") 'Programmdatei 
            .Add("fxp") 'Visual FoxPro 
            .Add("hlp") 'Hilfedatei 
            .Add("hta") 'HTML Programm 
            .Add("inf") 'Setup Informationsdatei 
            .Add("ins") 'Internet Kommunikation Einstellungsdatei 
            .Add("isp") 'Dienstanbieter Einstellungsdatei 
            .Add("its") 'Internet Übertragungsdatei 
            .Add("jar") 'Java Archivdatei 
            .Add("js") 'Java Quellcode Datei 
            .Add("jse") 'Jscript Codierungsdatei 
            .Add("ksh") 'UNIX Shell Programm 
            .Add("lnk") 'Verknüpfung 
            .Add("mad") 'Microsoft Acces Moduldatei 
            .Add("maf") 'Microsoft Access Datei 
            .Add("mag") 'Microsoft Access Diagrammdatei 
            .Add("mam") 'Microsoft Access Makrodatei 
            .Add("maq") 'Microsoft Access-Datenabfragedatei 
            .Add("mar") 'Microsoft Access-Berichtsdatei 
            .Add("mas") 'Microsoft Access-Speicherabfragedatei 
            .Add("mat") 'Microsoft Access-Tabellenverknüpfungsdatei 
            .Add("mau") 'Microsoft Media Attachment Unit 
            .Add("mav") 'Microsoft Access-Sichtdatei 
            .Add("maw") 'Microsoft Access-Datenblattdatei 
            .Add("mda") 'Microsoft Access-Assistentendatei 
            .Add("mdb") 'Microsoft Access-Datenbankdatei 
            .Add("mde") 'Microsoft Access Linkdatei 
            .Add("mdt") 'Microsoft Access-Assistentendatei 
            .Add("mdw") 'Microsoft Access-Arbeitsgruppendatei 
            .Add("mdz") 'Microsoft Access-Anwendervorlagendatei 
            .Add("msc") 'Windows Systemkonsole 
            .Add("msi") 'Windows-Installationsdatei 
            .Add("msp") 'Datei mit Fehlerkorrekturaktualisierung 
            .Add("mst") 'Datei mit Installationsprogrammdaten 
            .Add("ocx") 'OCX-Datei 
            .Add("ops") 'Windows 98 Optimierungsdatei 
            .Add("pcd") 'Photo-CD 
            .Add("pif") 'Programm Verknüpfungsdatei 
            .Add("prf") 'Windows Programm Einstellungsdatei 
            .Add("prg") 'Programmdatei 
            .Add("ps1") 'Microsoft Powershell-Skript 
            .Add("pst") 'Microsoft Outlook personliche Datei 
            .Add("reg") 'Windows Registrierdatei 
            .Add("scf") 'Windows Speicherortdatei 
            .Add("scr") 'Screensaver 
            .Add("sct") 'Windows Skriptdatei 
            .Add("shb") 'Dokument Verknüpfungsdatei 
            .Add("shs") 'Shell-Erweiterung 
            .Add("tmp") 'Temporäre Datei 
            .Add("url") 'Verknüpfung mit URL 
            .Add("vb") 'VBScript Datei 
            .Add("vbe") 'VBScript Kodierungsdatei 
            .Add("vbs") 'VBScript Skriptdatei 
            .Add("vsmacros") 'Microsoft Visual Studio Makros 
            .Add("vss") 'Microsoft Visio Schablonendatei 
            .Add("vst") 'Microsoft Visio Vorlagendatei 
            .Add("vsw") 'Microsoft Visio Arbeitsbereichdatei 
            .Add("ws") 'Windows Skript 
            .Add("wsc") 'Windows Skriptkomponente 
            .Add("wsf") 'Windows Skriptdatei 
            .Add("wsh") 'Windows Skripteinstellungen 
        End With

        Return result
    End Function
End Class
