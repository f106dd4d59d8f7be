' Reads a language name from the add-in's registry settings and applies the matching culture to
' the current thread, storing the name in gzoholanguage and the culture code in cultureinfo. The
' Word key is checked first, then Excel, then PowerPoint. Any failure is reported only at the Info
' log level.
Imports ObroVik.MSO

Partial Public Class AddinModule
    Inherits ObroVik.MSO.OBDELIXAddinModule

    Public Sub languageselection()
        Dim cinfo As System.Globalization.CultureInfo
        Dim ex As Exception
        Try
            gzoholanguage = get_regkey("Software\Microsoft\Office\Word\Addins\MyEvdezaPlugin.AddinModule", "Language")
            ' An empty result moves the lookup on to the Excel key and then the PowerPoint key, so
            ' the first host with a non-empty value wins.
            If gzoholanguage = "" Then
                gzoholanguage = get_regkey("Software\Microsoft\Office\Excel\Addins\MyEvdezaPlugin.AddinModule", "Language")
            End If
            If gzoholanguage = "" Then
                gzoholanguage = get_regkey("Software\Microsoft\Office\Powerpoint\Addins\MyEvdezaPlugin.AddinModule", "Language")
            End If

            ' For example, "German" gives "de-DE", while an empty or unlisted name such as
            ' "Polish" falls to Case Else and gives "en-US".
            Select Case gzoholanguage
                Case "English"
                    cultureinfo = "en-US"
                Case "Arabic"
                    cultureinfo = "ar-EG"
                Case "Bulgarian"
                    cultureinfo = "bg-BG"
                Case "German"
                    cultureinfo = "de-DE"
                Case "Spanish"
                    cultureinfo = "es-ES"
                Case "French"
                    cultureinfo = "fr-FR"
                Case "Italian"
                    cultureinfo = "it-IT"
                Case "Japanese"
                    cultureinfo = "ja-JP"
                Case "Korean"
                    cultureinfo = "ko-KR"
                Case "Dutch"
                    cultureinfo = "nl-NL"
                Case "Swedish"
                    cultureinfo = "sv-SE"
                Case "Turkish"
                    cultureinfo = "tr-TR"
                Case "Chinese"
                    cultureinfo = "zh-CN"
                Case Else
                    cultureinfo = "en-US"
            End Select
            cinfo = New System.Globalization.CultureInfo(cultureinfo)
            ' Setting both cultures makes formatting and resource lookup follow the same language,
            ' but only for the calling thread.
            System.Threading.Thread.CurrentThread.CurrentCulture = cinfo
            System.Threading.Thread.CurrentThread.CurrentUICulture = cinfo

        Catch ex
            ' Errors show message boxes only when the log level is exactly "Info". Otherwise they
            ' are swallowed, and the thread keeps whatever culture was in place when the failure
            ' happened.
            If gEvdezaLogLevel = "Info" Then
                MsgBox("Err:" & ex.Message)
                MsgBox("Err:" & ex.StackTrace)
            End If
        End Try
    End Sub
End Class
