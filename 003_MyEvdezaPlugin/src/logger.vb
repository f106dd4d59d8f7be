''' <summary>
''' Message kinds that callers pass as Showmsgwindow's img argument: 2 shows the warning image,
''' 1 the info image.
''' </summary>
Public Enum logger
    WarningMessage = 2
End Enum

Public Enum VBLogEventTypeCategory
    Debug = 1
End Enum
