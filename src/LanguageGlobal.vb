Imports Microsoft.Win32

''' <summary>
''' The texts of the user interface in the current language (gintCurLanguageNo).
''' </summary>
Module LanguageGlobal
    Friend gstrLge_Mnu_File As String
    Friend gstrLge_Mnu_Exit As String
    Friend gstrLge_Mnu_Info As String
    Friend gstrLge_MnuInfo_About As String
    Friend gstrLge_Options As String
    Friend gstrLge_Configuration As String
    Friend gstrLge_Language As String
    Friend gstrLge_English As String
    Friend gstrLge_Swedish As String
    Friend gstrLge_German As String
    Friend gstrLge_French As String
    Friend gstrLge_Spanish As String
    Friend gstrLge_Danish As String
    Friend gstrLge_Finnish As String
    Friend gstrLge_Norwegian As String
    Friend gstrLge_UnexpectedError As String

    ''' <summary>
    ''' Only the English texts exist, so every language number gets them.
    ''' </summary>
    Friend Sub SetLanguage()
        LanguageEnglish.SetEnglish()
    End Sub

    Friend Sub WriteLanguageToRegistry()
        Dim objRegKey As RegistryKey

        Try
            objRegKey = Registry.LocalMachine.CreateSubKey(gstrRegistryPath)
            objRegKey.SetValue("Language", gintCurLanguageNo)
            objRegKey.Close()
        Catch ex As Exception
            ErrorLogWrite("LanguageGlobal_WriteLanguageToRegistry", ex.Source & ": " & ex.GetType.ToString & "/" & ex.Message)
        End Try
    End Sub

End Module
