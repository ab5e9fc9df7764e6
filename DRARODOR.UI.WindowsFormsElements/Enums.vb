''' <summary>
''' Enumerations for the UI controls; DRARODORProgressBarShowTypes selects how DRARODORUcProgress
''' displays and animates.
''' </summary>
Public Module Enums
    Public Enum FileAskType
        fatOpenFile = 1
        fatSaveFile = 2
        fatDirectory = 3
    End Enum

    Public Enum DRARODORProgressBarShowTypes
        pbstHidden = 1
        pbstNotRunning = 2
        pbstDummy = 3
        pbstStep = 4
    End Enum

End Module
