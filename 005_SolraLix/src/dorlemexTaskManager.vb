''' <summary>
''' Task Manager names the release service shares. A release file's Type column holds one of
''' enumReleaseFileType, and Release.InstallNow installs each file by it.
''' </summary>
Public Class dorlemexTaskManager

    Public Enum enumReleaseFileType
        SQLScript = 1
        WebFiles = 2
        TaskMan = 3
        CMPWeb = 4
        Conversion = 5
        Classes = 6
        ClientComponent = 7
    End Enum

End Class
