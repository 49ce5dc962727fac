''' <summary>
''' Declares the operations for handling files in a review round stored in WebDAV folders. A round
''' folder is found by deliverable and round keys, and a source folder is created in it. Files can
''' be copied between the source folder and the round. Transfers are offered both as direct
''' download/upload calls and as URL-returning calls. Two read-only flags sit beside these pairs,
''' and errors are appended as messages.
''' </summary>
Public Interface IReview
    Function getRoundFolder(ByVal reviewDeliverableKey As Long, ByVal reviewRoundKey As Long) As WebDAVListItem
    Function createSourceFolder(ByVal roundFolder As WebDAVListItem) As String
    Function copyReviewFileToSource(ByVal filePath As String, ByVal sourceFolderID As String, ByVal reviewRoundFileKey As Long) As String
    Sub copySourceFileToRound(ByVal roundFolder As WebDAVListItem, ByVal sourceFileID As String, ByVal newFileName As String)
    ReadOnly Property classPerformsDownload As Boolean
    Function sourceFileDownload(ByVal sourceFileID As String, ByVal localFilePath As String) As Boolean
    Function sourceFileDownloadURL(ByVal sourceFileID As String, Optional isForDeliverable As Boolean = False) As String
    ReadOnly Property classPerformsUpload As Boolean
    Function reviewFileUploadURL(ByVal roundfolderID As String) As String
    Function reviewFileUpload(ByVal roundFolderID As String, ByVal localFilePath As String) As Boolean
    Sub appendReviewError(ByVal message As String)
End Interface
