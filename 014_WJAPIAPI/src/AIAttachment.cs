using System;
using System.Collections;
using System.Data;
using System.Linq;
using System.Web;
using GALTEVIO.Framework;
using com.TheSilentGroup.Fluorine;

namespace WJAPI.API
{
    /// <summary>
    /// API implementation for attaching an already uploaded file to a record.
    ///
    /// Only exposes the <c>finalize</c> sub-action, which is called after the
    /// file bytes have been uploaded to <c>attachments/{folderName}/{safeFile}</c>.
    ///
    /// This endpoint:
    ///   1. Verifies the signed finalize token.
    ///   2. Re-validates permission via the <c>sptAttachmentValidatePermission</c>
    ///      proc (defends against the case where the user lost their right
    ///      between token issue and finalize).
    ///   3. Checks the S3 object exists, has a valid size, and sniffs its
    ///      magic bytes to confirm a supported type.
    ///   4. Inserts a tAttachment row via the <c>sptAttachmentInsertWebDav</c> proc.
    ///   5. Returns the AttachmentKey and file details.
    /// </summary>
    public class AIAttachment : APIBase
    {
        /// <summary>
        /// The path is kept as given. postHandler splits it later, and only the fifth segment
        /// chooses the action.
        /// </summary>
        public AIAttachment(string path)
        {
            this.path = path;
        }

        /// <summary>
        /// Only POST with the finalize action is served. Every other verb answers through
        /// responseInvalid.
        /// </summary>
        public override void getHandler()
        {
            responseInvalid();
        }

        public override void putHandler()
        {
            responseInvalid();
        }

        public override void deleteHandler()
        {
            responseInvalid();
        }

        public override void postHandler()
        {
            // The action is the fifth path segment (e.g. ".../AIAttachment/finalize").
            string[] pathParts = path.TrimEnd('/').Split('/');
            // The leading slash yields an empty first segment, so "/api/x/AIAttachment/finalize"
            // puts "finalize" at index 4. Lowercasing lets "Finalize" match too. Shorter paths
            // give an empty action and fall to the default.
            string action = pathParts.Length >= 5 ? pathParts[4].ToLower() : "";

            switch (action)
            {
                case "finalize":
                    executeFinalize();
                    break;
                default:
                    responseInvalid();
                    break;
            }
        }

        // ============================================================
        // Finalize: verify token, check S3 object, insert tAttachment
        // ============================================================

        private void executeFinalize()
        {
            try
            {
                writeToLog("AIAttachment.executeFinalize: Method started");

                Hashtable requestData = readSingleRequest();
                // When readSingleRequest returns null it has already appended the error, so
                // nothing more is reported here.
                if (requestData == null) return;

                string finalizeToken = u.OverrideBlank(requestData["finalizeToken"]);
                if (finalizeToken.Length == 0)
                {
                    appendError("finalizeToken is required.", "", 401, StatusCodes.BAD_REQUEST);
                    return;
                }

                // ---- 1. Verify token ----
                var claims = AttachmentFinalizeToken.TryVerify(finalizeToken);
                if (claims == null)
                {
                    appendError("finalizeToken is invalid or expired.", "", 401, StatusCodes.BAD_REQUEST);
                    return;
                }

                // The file name is the only body field read besides the token. Company, user,
                // entity, entity key and S3 key all come from the verified claims, so editing the
                // body cannot retarget the attachment.
                string fileName = u.OverrideBlank(requestData["fileName"]);

                // The entity must be on the allow-list before any database call is made.
                if (!AttachmentManager.EntityAllowList.Contains(claims.Entity))
                {
                    appendError("Unsupported entity type in token: " + claims.Entity, "", 400, StatusCodes.BAD_REQUEST);
                    return;
                }

                // ---- 2. Pre-gate: re-validate permission (defense in depth) ----
                string pgErr = AttachmentManager.ValidateAttachable(
                    d, u, claims.CompanyKey, claims.UserKey, claims.Entity, claims.EntityKey);
                if (pgErr != null)
                {
                    appendError(pgErr, "", 400, StatusCodes.BAD_REQUEST);
                    return;
                }

                // ---- 3 & 4. HEAD S3, magic-byte validation, insert ----
                // All business logic lives in AttachmentManager.AttachFromS3Key.
                try
                {
                    // The catches below send ArgumentException to a 400 error and any other
                    // exception to a 500 error.
                    var result = AttachmentManager.AttachFromS3Key(
                        d, u, dw, claims.CompanyKey, claims.UserKey,
                        claims.Entity, claims.EntityKey, claims.S3Key, fileName,
                        log: new System.Action<string>(writeToLog));

                    ASObject attached = new ASObject();
                    attached["attachmentKey"] = result.AttachmentKey;
                    attached["entity"]        = result.Entity;
                    attached["entityKey"]     = result.EntityKey;
                    attached["folderName"]    = result.FolderName;
                    attached["fileName"]      = result.FileName;
                    attached["fileSize"]      = result.FileSize;
                    attached["mimeType"]      = result.MimeType;

                    // The attachment entry is written only on success; failures leave data without
                    // it.
                    data["attachment"] = attached;
                    writeToLog(string.Format("AIAttachment.executeFinalize: AttachmentKey={0}", result.AttachmentKey));
                }
                catch (ArgumentException argEx)
                {
                    writeToLog("AIAttachment.executeFinalize: Validation failed - " + argEx.Message);
                    appendError(argEx.Message, "", 400, StatusCodes.BAD_REQUEST);
                }
                catch (Exception finalizeEx)
                {
                    writeToLog("AIAttachment.executeFinalize: Failed - " + finalizeEx.GetType().Name + ": " + finalizeEx.Message);
                    appendError("Finalize failed: " + finalizeEx.Message, "", 500, StatusCodes.BAD_REQUEST);
                }
            }
            catch (Exception ex)
            {
                // This outer catch covers failures outside the inner try, such as reading the
                // request, verifying the token or running the permission proc.
                writeToLog("AIAttachment.executeFinalize: Exception - " + ex.GetType().Name + ": " + ex.Message);
                writeToLog("AIAttachment.executeFinalize: StackTrace - " + ex.StackTrace);
                appendError("Error finalizing attachment: " + ex.Message, "", 500, StatusCodes.BAD_REQUEST);
            }
        }

        // ============================================================
        // Request parsing helper
        // ============================================================

        private Hashtable readSingleRequest()
        {
            // The body arrives as parms["array"], either as object[] or as ArrayList, and only its
            // first element is used.
            if (parms == null || parms["array"] == null)
            {
                appendError("Request body is required.", "", 400, StatusCodes.BAD_REQUEST);
                return null;
            }

            Hashtable requestData = null;
            var arr = parms["array"] as object[];
            // An empty or non-array value falls through to the ArrayList check, which leaves
            // requestData null and reports the error below.
            if (arr != null && arr.Length > 0)
                requestData = arr[0] as Hashtable;
            else
            {
                var list = parms["array"] as ArrayList;
                if (list != null && list.Count > 0)
                    requestData = list[0] as Hashtable;
            }

            if (requestData == null)
            {
                appendError("Request body must be a valid finalize request object.", "", 400, StatusCodes.BAD_REQUEST);
                return null;
            }
            return requestData;
        }
    }
}
