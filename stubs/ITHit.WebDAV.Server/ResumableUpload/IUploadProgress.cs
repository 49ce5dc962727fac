// Stands in for ITHit's IUploadProgress (WebDAV server engine): how far the uploads under an item have come.
using System;

namespace ITHit.WebDAV.Server.ResumableUpload
{
    public interface IUploadProgress
    {
        DateTime LastChunkSaved { get; }
        long BytesUploaded { get; }
        long TotalContentLength { get; }
        IResumableUpload[] UploadProgress { get; }
    }
}
