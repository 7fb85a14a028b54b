Module Globals

    ' The settings file WELVATO_Analytics.INI beside the program. Load sets it; Add Server, Drop
    ' Server, LoadDropDowns and Validate_Form read it.
    Public g_strINIFilePath As String

    ' The password that Load hands to WELVATOScrambleIT to read the Key1 value.
    Public Const Decryptpassword As String = "WELVATO Query Analytics Key"

End Module
