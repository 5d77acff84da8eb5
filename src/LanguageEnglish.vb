''' <summary>
''' Fills every interface text of LanguageGlobal with its English wording. SetLanguage calls it
''' whatever gintCurLanguageNo holds, so these strings are the texts for every language number.
''' </summary>
Module LanguageEnglish

    Friend Sub SetEnglish()
        gstrLge_Mnu_File = "File"
        gstrLge_Mnu_Exit = "Exit"
        gstrLge_Mnu_Info = "Info"
        gstrLge_MnuInfo_About = "About..."
        gstrLge_Options = "Options"
        gstrLge_Configuration = "Configuration"
        gstrLge_Language = "Language"
        gstrLge_English = "English"
        gstrLge_Swedish = "Swedish"
        gstrLge_German = "German"
        gstrLge_French = "French"
        gstrLge_Spanish = "Spanish"
        gstrLge_Danish = "Danish"
        gstrLge_Finnish = "Finnish"
        gstrLge_Norwegian = "Norwegian"
        gstrLge_UnexpectedError = "Unexpected error"
    End Sub

End Module
