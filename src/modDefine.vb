''' <summary>
''' Shared records, the command result enum, the fixed target description with its two image names
''' and count, and PackageVersion, which starts empty.
''' </summary>
Module modDefine
    Structure T_FILE_PATH
        Dim mainCpu As String
        Dim rmCpu As String
    End Structure

    Structure T_TARGET_INFO
        Dim strTarget As String
        Dim strMainCpu As String
        Dim strRmCpu As String
        Dim intFileNum As Integer
    End Structure

    Enum E_CMD_RET
        E_OK
        E_NG
        E_NAK
    End Enum

    Public TargetInfo As T_TARGET_INFO = New T_TARGET_INFO With {.strTarget = "RMU-01", .strMainCpu = "RMU_01_CPU", .strRmCpu = "RMU_01_RM", .intFileNum = 2}
    Public PackageVersion As String = ""

End Module
