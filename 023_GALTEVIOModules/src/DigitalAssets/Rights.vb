Namespace DigitalAssets
    ''' <summary>What a user may do with a digital-asset folder (Folder.HasRight reads the Allow* columns).</summary>
    Public Enum FolderRight
        Read
        Add
        AddFile
        Change
        Delete
    End Enum

    ''' <summary>What a user may do with a digital-asset file (File.HasRight).</summary>
    Public Enum FileRight
        Read
        Update
        Change
        Delete
    End Enum
End Namespace
