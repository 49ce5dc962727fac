/*
 * Turns a file already uploaded to S3-backed storage into an attachment row for an allow-listed
 * entity, and builds the storage path that such a file is uploaded to. AttachFromS3Key runs the
 * main pipeline in this order: it checks the entity and key prefix, opens an AmazonWebDAV client,
 * HEADs the object for its size, downloads it, sniffs its magic bytes, checks the extension,
 * optionally re-encodes JPEG or PNG, and inserts the row through InsertAttachmentRow. Most
 * rejections after the object is found call TryDeleteOrphan, so a refused upload does not stay in
 * the bucket. ValidateAttachable is a separate permission gate that callers run first. Both procs
 * share the caller's DAL instance, so each one resets its parameters before adding its own.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Web;
using GALTEVIO.Framework;
using com.TheSilentGroup.Fluorine;

namespace WJAPI.API
{
    /// <summary>
    /// Reusable attachment-to-entity helpers, used by the HTTP
    /// <see cref="AIAttachment"/> endpoint.
    ///
    /// Backed by the generic permission sproc sptAttachmentValidatePermission
    /// and the insert sproc sptAttachmentInsertWebDav.
    /// </summary>
    internal static class AttachmentManager
    {
        /// <summary>
        /// Size bound checked against the HEAD result in AttachFromS3Key (25 × 1024 × 1024 =
        /// 26214400); an object of 0 bytes or of 26214401 bytes or more is deleted and rejected.
        /// </summary>
        internal const long MAX_BYTES = 26214400; // 25 MB

        /// <summary>
        /// Canonical entity names that ValidateAttachable and AttachFromS3Key accept. The
        /// comparison ignores case, so "tvoucher" passes and is then sent on in the caller's own
        /// casing to the procs and to the prefix check.
        /// </summary>
        internal static readonly HashSet<string> EntityAllowList = new HashSet<string>(
            new[] { "ExpenseReceipt", "tVoucher" },
            StringComparer.OrdinalIgnoreCase);

        /// <summary>
        /// Lists each MIME type that DetectMimeFromMagicBytes can return, with a default extension
        /// for it. Its keys are shown in the unsupported-type error message, and ExtForMime gives
        /// ".bin" for any type not found here.
        /// </summary>
        internal static readonly Dictionary<string, string> AllowedMime = new Dictionary<string, string>(
            StringComparer.OrdinalIgnoreCase)
        {
            { "image/jpeg",      ".jpg"  },
            { "image/png",       ".png"  },
            { "image/heic",      ".heic" },
            { "image/gif",       ".gif"  },
            { "image/bmp",       ".bmp"  },
            { "image/tiff",      ".tif"  },
            { "application/pdf", ".pdf"  },
            { "application/zip", ".zip"  }
        };

        /// <summary>
        /// Spaces are removed and the text is lower-cased before matching, so "Expense Receipt" and
        /// "tExpenseReceipt" both give "ExpenseReceipt", and "Voucher" gives "tVoucher"; any other
        /// input, including null or empty, gives null.
        /// </summary>
        internal static string NormalizeEntity(string entity)
        {
            if (string.IsNullOrEmpty(entity)) return null;
            switch (entity.Replace(" ", "").ToLowerInvariant())
            {
                case "expensereceipt":
                case "texpensereceipt": return "ExpenseReceipt";
                case "voucher":
                case "tvoucher":        return "tVoucher";
                default:                return null;
            }
        }

        // ============================================================
        // BuildAttachmentPath
        // ============================================================

        public static ASObject BuildAttachmentPath(
            Functions f,
            long companyKey,
            string entity,
            long entityKey,
            string requestedFileName,
            string requestedContentType)
        {
            // Per-company WebDAV options; they drive the safeFileName call below.
            var webDAVOptions = f.GetWebDAVServerOptions(companyKey, 0);

            // The caller's content type wins; otherwise the type is guessed from the extension,
            // which can still be null (e.g. "scan.txt"), and in that case the payload reports
            // "application/octet-stream".
            string contentType = string.IsNullOrEmpty(requestedContentType)
                ? GuessContentTypeFromFilename(requestedFileName)
                : requestedContentType;

            // With no file name, a default is built from the type: "image/png" gives
            // "attachment.png", and a null or unknown type gives "attachment.bin".
            string fileName = string.IsNullOrEmpty(requestedFileName)
                ? ("attachment" + ExtForMime(contentType))
                : requestedFileName;

            // AttachFromS3Key calls WebDAV.safeFileName again, with the same company options, on
            // the file segment of the key before inserting the row.
            fileName = WebDAV.safeFileName(fileName, webDAVOptions);

            string folderName = WebDAV.getAttachmentFolder(entity, entityKey.ToString());
            // AttachFromS3Key splits this "attachments/{folder}/{file}" shape at the first slash
            // after the prefix to get the folder and file names back.
            string outputPath = "attachments/" + folderName + "/" + fileName;

            var payload = new ASObject();
            payload["folderName"]  = folderName;
            payload["fileName"]    = fileName;
            payload["s3Key"]       = outputPath;
            payload["contentType"] = contentType ?? "application/octet-stream";
            return payload;
        }

        // ============================================================
        // Phase 1 — generic public helpers
        // ============================================================

        /// <summary>
        /// Generic permission pre-gate. Wraps the generic sproc
        /// sptAttachmentValidatePermission. Returns null on success, or a
        /// human-readable error message on denial.
        /// </summary>
        public static string ValidateAttachable(
            DAL d,
            Utilities u,
            long companyKey,
            long userKey,
            string entity,
            long entityKey)
        {
            // The allow-list is checked before any database call, so an unsupported entity never
            // reaches the proc; the message lists the allowed names.
            if (string.IsNullOrEmpty(entity) || !EntityAllowList.Contains(entity))
                return "Unsupported entity type: " + (entity ?? "(null)")
                     + ". Allowed: " + string.Join(", ", EntityAllowList);

            // Resets the DAL's parameters before adding this proc's set, because the same DAL
            // instance is used again for the insert proc.
            d.RemoveParameters(false);
            d.AddParameter("@CompanyKey",        companyKey);
            d.AddParameter("@UserKey",           userKey);
            d.AddParameter("@AssociatedEntity",  entity);
            d.AddParameter("@EntityKey",         entityKey);
            DataRow row = d.ExecuteDataRow("sptAttachmentValidatePermission");
            // An empty result counts as a denial, not as permission.
            if (row == null) return "Permission check returned no rows.";

            // Only a non-null CanAttach that converts to 1 allows the attach; NULL, 0 or any other
            // value falls through to the error path.
            bool allowed = row["CanAttach"] != DBNull.Value &&
                           Convert.ToInt32(row["CanAttach"]) == 1;
            if (allowed) return null;

            // Returns the proc's ErrorMessage when it is non-blank, and a generic denial when it
            // is blank.
            string errMsg = u.OverrideBlank(row["ErrorMessage"]);
            return errMsg.Length > 0 ? errMsg : "Permission denied.";
        }

        /// <summary>
        /// Insert a tAttachment row via the generic sproc
        /// sptAttachmentInsertWebDav.
        /// </summary>
        private static long InsertAttachmentRow(
            DAL d,
            Utilities u,
            Functions f,
            long companyKey,
            long userKey,
            string entity,
            long entityKey,
            string folderName,
            string fileName,
            long   fileSize)
        {
            // Company options are read here only to pass the useSafeFileName flag to the proc as 1
            // or 0.
            var webDAVOptions = f.GetWebDAVServerOptions(companyKey, 0);

            d.RemoveParameters(false);
            d.AddParameter("@CompanyKey",         companyKey);
            d.AddParameter("@AssociatedEntity",   entity);
            d.AddParameter("@EntityKey",          entityKey);
            d.AddParameter("@AddedBy",            userKey);
            d.AddParameter("@FileName",           fileName);
            d.AddParameter("@Comments",           DBNull.Value);
            d.AddParameter("@Path",               folderName);       // folder segment, NOT full prefix
            d.AddParameter("@FileID",             DBNull.Value);
            d.AddParameter("@Size",               fileSize);
            d.AddParameter("@SafeFileName",       webDAVOptions.useSafeFileName ? 1 : 0);
            d.ExecNonQuery("sptAttachmentInsertWebDav");

            // The new key comes from the proc's return value; a missing value becomes 0 and
            // throws, and AttachFromS3Key catches that to delete the stored object before
            // rethrowing.
            long key = u.OverrideBlank((object)d.ReturnValue, (long)0, "");
            if (key <= 0)
                throw new InvalidOperationException("sptAttachmentInsertWebDav did not return a valid AttachmentKey.");
            return key;
        }

        // ============================================================
        // Phase 3 — RE-ENCODE: strip EXIF/GPS/thumbnail/color-profile metadata
        //
        // Uploaded receipts could otherwise carry recoverable GPS, timestamps,
        // camera model, and occasionally embedded JPEG thumbnails of the original
        // image. Re-encoding via System.Drawing strips all auxiliary PropertyItems
        // and custom PNG/JPEG chunks, leaving only the pixel matrix plus
        // codec-required fields.
        //
        // Only JPEG and PNG are re-encoded. Returns null when the image is not
        // re-encoded or on any failure, so the original bytes are kept.
        // ============================================================
        internal static byte[] ReencodeImageStrippingMetadata(byte[] originalBytes, string detectedMime)
        {
            // Returns null, meaning "keep the original bytes", for empty input and for any type
            // other than JPEG or PNG.
            if (originalBytes == null || originalBytes.Length == 0) return null;
            if (detectedMime != "image/jpeg" && detectedMime != "image/png") return null;

            try
            {
                // The image is decoded with embedded color management off and image-data
                // validation on; a corrupt image throws here and the catch turns that into null.
                using (var msIn = new MemoryStream(originalBytes))
                using (var img = Image.FromStream(msIn, useEmbeddedColorManagement: false, validateImageData: true))
                using (var bmp = new Bitmap(img.Width, img.Height, PixelFormat.Format32bppArgb))
                {
                    // Drawing into a new 32-bit ARGB bitmap copies only the pixels; the property
                    // items of img are not carried over to bmp.
                    using (var g = Graphics.FromImage(bmp))
                    {
                        g.CompositingQuality   = System.Drawing.Drawing2D.CompositingQuality.HighQuality;
                        g.InterpolationMode    = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic;
                        g.SmoothingMode        = System.Drawing.Drawing2D.SmoothingMode.HighQuality;
                        g.PixelOffsetMode      = System.Drawing.Drawing2D.PixelOffsetMode.HighQuality;
                        g.DrawImage(img, 0, 0, img.Width, img.Height);
                    }
                    // Reads the tag from the source image before it is lost and applies it to the
                    // pixels instead. The first two bytes are read as UInt16; for example, a value
                    // of 6 rotates the bitmap with Rotate90FlipNone, so the picture keeps its
                    // displayed orientation once the tag is gone.
                    if (Array.IndexOf(img.PropertyIdList, 0x0112) >= 0)
                        bmp.RotateFlip(RotateFlipForOrientation(BitConverter.ToUInt16(img.GetPropertyItem(0x0112).Value, 0)));

                    using (var msOut = new MemoryStream())
                    {
                        if (detectedMime == "image/jpeg")
                        {
                            // If no JPEG encoder is installed, the method returns null and the
                            // original bytes are kept.
                            var jpegCodec = ImageCodecInfo.GetImageEncoders()
                                .FirstOrDefault(c => c.MimeType == "image/jpeg");
                            if (jpegCodec == null) return null;

                            var encParams = new EncoderParameters(1);
                            // Quality is fixed at 90, so the output can be larger or smaller than
                            // the input; AttachFromS3Key records whichever size it actually
                            // uploaded.
                            encParams.Param[0] = new EncoderParameter(Encoder.Quality, 90L);
                            bmp.Save(msOut, jpegCodec, encParams);
                        }
                        else
                        {
                            // PNG output uses the default encoder, so no pixel data is lost.
                            bmp.Save(msOut, ImageFormat.Png);
                        }
                        return msOut.ToArray();
                    }
                }
            }
            catch (Exception)
            {
                // Any failure while decoding, drawing or encoding gives null, and the caller then
                // keeps the original bytes unchanged.
                return null;
            }
        }

        /// <summary>
        /// Values 2 to 8 map to a rotate/flip pair (e.g. 3 maps to Rotate180FlipNone, 8 to
        /// Rotate270FlipNone); 1 and any other value leave the pixels as they are.
        /// </summary>
        private static RotateFlipType RotateFlipForOrientation(int orientation)
        {
            switch (orientation)
            {
                case 2:  return RotateFlipType.RotateNoneFlipX;
                case 3:  return RotateFlipType.Rotate180FlipNone;
                case 4:  return RotateFlipType.Rotate180FlipX;
                case 5:  return RotateFlipType.Rotate90FlipX;
                case 6:  return RotateFlipType.Rotate90FlipNone;
                case 7:  return RotateFlipType.Rotate270FlipX;
                case 8:  return RotateFlipType.Rotate270FlipNone;
                default: return RotateFlipType.RotateNoneFlipNone;
            }
        }

        // ============================================================
        // Phase 2 — AttachFromS3Key
        //
        // The HEAD → magic-byte → re-encode → insert pipeline, kept out of the
        // HTTP layer (AIAttachment.executeFinalize).
        //
        // Caller MUST have already verified the user is authorized for this
        // action. This helper performs S3 verification, magic-byte sniffing, and
        // the tAttachment insert — but does NOT re-validate permission.
        // ============================================================
        public class Result
        {
            /// <summary>
            /// AIAttachment copies these fields into the response; FileSize is the size after any
            /// re-encode, and MimeType is the sniffed type, not one the caller supplied.
            /// </summary>
            public long   AttachmentKey;
            public string Entity;
            public long   EntityKey;
            public string FolderName;
            public string FileName;
            public long   FileSize;
            public string MimeType;
        }

        /// <summary>
        /// Verify the S3 object, magic-byte-validate it, write the tAttachment row,
        /// and best-effort delete the S3 object if validation or the insert fails.
        /// <para>
        /// Throws <see cref="ArgumentException"/> for caller-correctable input problems
        /// (unsupported entity, missing S3 object, wrong size, unsupported type)
        /// — the HTTP wrapper maps these to a 400 response.
        /// Throws other exceptions for unexpected errors (S3 connection, DB failure)
        /// — the HTTP wrapper maps these to a 500 response.
        /// </para>
        /// </summary>
        public static Result AttachFromS3Key(
            DAL        d,
            Utilities  u,
            Functions  f,
            long       companyKey,
            long       userKey,
            string     entity,
            long       entityKey,
            string     s3Key,
            string     requestedFileName,
            Action<string> log = null)
        {
            // A no-op default lets every later step call log without a null check.
            if (log == null) log = _ => { };   // no-op default if caller doesn't supply

            // ---- Defense-in-depth: re-confirm entity allow-list ----
            if (string.IsNullOrEmpty(entity) || !EntityAllowList.Contains(entity))
                throw new ArgumentException("Unsupported entity type: " + (entity ?? "(null)")
                    + ". Allowed: " + string.Join(", ", EntityAllowList));
            if (string.IsNullOrEmpty(s3Key))
                throw new ArgumentException("s3Key is required.");

            // Ties the key to the record. For entity "tVoucher" and key 42, the key must start
            // with "attachments/tVoucher_42_" in any case; the trailing underscore makes a key
            // under "tVoucher_420_" fail. The check runs before S3 is touched.
            string expectedFolderPrefix =
                "attachments/" + entity + "_" + entityKey + "_";
            if (!s3Key.StartsWith(expectedFolderPrefix, StringComparison.OrdinalIgnoreCase))
                throw new ArgumentException("S3 key does not match this entity's expected folder prefix.");

            // ---- Open the S3 client ----
            var webDAVOptions = f.GetWebDAVServerOptions(companyKey, 0);
            // Needs a live ASP.NET request, because the server object is taken from
            // HttpContext.Current.
            HttpServerUtility server = HttpContext.Current.Server;
            ASObject awsAccessData = null;
            // server and awsAccessData are passed by ref; awsAccessData starts as null.
            var amazonWD = AmazonWebDAV.getAmazonWD(userKey, companyKey, ref server, webDAVOptions, ref awsAccessData);
            if (amazonWD == null)
                throw new InvalidOperationException("Could not initialize AmazonWebDAV — check WebDAV server options for company.");

            // ---- HEAD the object: existence + size + magic-bytes ----
            long originalSize;
            // A failure of the HEAD call itself is wrapped as InvalidOperationException, so it
            // leads to a 500 response, not a 400.
            try { originalSize = amazonWD.headObject(s3Key); }
            catch (Exception ex)
            {
                throw new InvalidOperationException("Could not HEAD S3 object: " + ex.Message, ex);
            }
            // A negative size means the object is absent, so there is nothing to delete and the
            // method only rejects.
            if (originalSize < 0)
                throw new ArgumentException("S3 object not found at the given key. Did the upload complete?");
            if (originalSize == 0 || originalSize > MAX_BYTES)
            {
                TryDeleteOrphan(amazonWD, s3Key, log, "size " + originalSize + " bytes invalid");
                throw new ArgumentException("S3 object size " + originalSize + " bytes is invalid. Allowed: 1 byte to " + MAX_BYTES + ".");
            }

            byte[] headBytes;
            // Despite the variable's name, this downloads the whole object, bytes 0 through
            // originalSize − 1, because the same array also feeds the re-encode step.
            try { headBytes = amazonWD.downloadBytes(s3Key, 0, originalSize - 1); }
            catch (Exception ex)
            {
                throw new InvalidOperationException("Could not read S3 object: " + ex.Message, ex);
            }
            // This case deletes the object but throws InvalidOperationException, so the endpoint
            // reports it through its general failure branch.
            if (headBytes == null || headBytes.Length < 4)
            {
                TryDeleteOrphan(amazonWD, s3Key, log, "downloaded bytes too short");
                throw new InvalidOperationException("S3 object content was too short to validate.");
            }

            // The type is decided from content alone; the caller's file name and content type play
            // no part here.
            string detectedMime = DetectMimeFromMagicBytes(headBytes);
            if (detectedMime == null)
            {
                TryDeleteOrphan(amazonWD, s3Key, log, "unsupported magic bytes");
                throw new ArgumentException("Uploaded file does not match a supported type. Allowed: " + string.Join(", ", AllowedMime.Keys) + ".");
            }

            // ---- Extract folder + canonical file name from s3Key ----
            string rel = s3Key.Substring("attachments/".Length);
            // For a rel of "folderX/receipt.jpg", the folder is "folderX" and the file is
            // "receipt.jpg"; any later slashes stay in the file part.
            int slashIdx = rel.IndexOf('/');
            if (slashIdx < 0)
            {
                TryDeleteOrphan(amazonWD, s3Key, log, "s3Key malformed");
                throw new ArgumentException("S3 key is malformed (no folder/file separator).");
            }
            string actualFolderName = rel.Substring(0, slashIdx);
            string actualFileName   = WebDAV.safeFileName(rel.Substring(slashIdx + 1), webDAVOptions);
            // A name with no extension is accepted. Any extension must be one
            // GuessContentTypeFromFilename knows, so ".exe" is rejected. The extension need not
            // match the sniffed type: "a.pdf" holding JPEG bytes passes.
            if (Path.GetExtension(actualFileName).Length > 0 && GuessContentTypeFromFilename(actualFileName) == null)
            {
                TryDeleteOrphan(amazonWD, s3Key, log, "file extension not allowed");
                throw new ArgumentException("File extension is not of a supported type.");
            }

            // ---- Strip EXIF / GPS / thumbnails / color profiles by re-encoding in place ----
            // Original bytes are kept on any failure. See ReencodeImageStrippingMetadata.
            log("AttachmentManager.AttachFromS3Key: entity="    + entity
              + ", key="           + entityKey
              + ", mime="          + detectedMime
              + ", originalSize="  + originalSize
              + ", s3Key="         + s3Key);

            // The recorded size stays at the original value unless the re-upload of re-encoded
            // bytes succeeds.
            long actualSize = originalSize;
            byte[] reencoded = ReencodeImageStrippingMetadata(headBytes, detectedMime);
            if (reencoded != null)
            {
                try
                {
                    // Writes the re-encoded bytes to the same key. A false return or an exception
                    // is only logged, and the insert then goes ahead with the original bytes and
                    // size.
                    bool reuploadOk = amazonWD.uploadBytes(s3Key, reencoded, detectedMime);
                    if (!reuploadOk) throw new InvalidOperationException("S3 re-upload returned false.");
                    actualSize = reencoded.Length;
                    log("AttachmentManager.AttachFromS3Key: re-encoded " + detectedMime
                      + " " + originalSize + " → " + actualSize + " bytes");
                }
                catch (Exception rex)
                {
                    log("AttachmentManager.AttachFromS3Key: re-encode upload failed ("
                      + rex.Message + "); keeping original bytes");
                }
            }

            // ---- Insert tAttachment via generic sproc, cleanup-on-failure ----
            long attachmentKey;
            // Any insert failure deletes the stored object and then rethrows the original
            // exception unchanged, so the HTTP layer can still tell ArgumentException from other
            // failures.
            try
            {
                attachmentKey = InsertAttachmentRow(
                    d, u, f, companyKey, userKey, entity, entityKey,
                    actualFolderName, actualFileName, actualSize);
            }
            catch
            {
                TryDeleteOrphan(amazonWD, s3Key, log, "tAttachment insert failed");
                throw;
            }

            log("AttachmentManager.AttachFromS3Key: AttachmentKey=" + attachmentKey);

            return new Result
            {
                AttachmentKey = attachmentKey,
                Entity        = entity,
                EntityKey     = entityKey,
                FolderName    = actualFolderName,
                FileName      = actualFileName,
                FileSize      = actualSize,
                MimeType      = detectedMime
            };
        }

        /// <summary>
        /// Best-effort delete: both the delete result and any exception are only logged, never
        /// thrown, so the caller's own exception is the one that propagates.
        /// </summary>
        private static void TryDeleteOrphan(AmazonWebDAV amazonWD, string s3Key, Action<string> log, string reason)
        {
            try
            {
                bool deleted = amazonWD.deleteObject(s3Key);
                log("AttachmentManager: orphan cleanup (" + reason + ") — deleteObject(" + s3Key + ") → " + deleted);
            }
            catch (Exception delEx)
            {
                log("AttachmentManager: orphan cleanup FAILED for " + s3Key + ": " + delEx.Message);
            }
        }

        // ============================================================
        // Detect MIME type from leading magic bytes.
        // Returns an AllowedMime key on success, null otherwise.
        // ============================================================
        internal static string DetectMimeFromMagicBytes(byte[] b)
        {
            // Checks run in a fixed order, and the first match wins; fewer than 4 bytes always
            // gives null, even for the 2-byte BMP test.
            if (b == null || b.Length < 4) return null;

            // JPEG: FF D8 FF
            if (b[0] == 0xFF && b[1] == 0xD8 && b[2] == 0xFF) return "image/jpeg";

            // PNG: 89 50 4E 47 0D 0A 1A 0A
            if (b.Length >= 8 &&
                b[0] == 0x89 && b[1] == 0x50 && b[2] == 0x4E && b[3] == 0x47 &&
                b[4] == 0x0D && b[5] == 0x0A && b[6] == 0x1A && b[7] == 0x0A)
                return "image/png";

            // PDF: %PDF-
            if (b.Length >= 5 &&
                b[0] == 0x25 && b[1] == 0x50 && b[2] == 0x44 && b[3] == 0x46 && b[4] == 0x2D)
                return "application/pdf";

            // GIF: GIF87a / GIF89a
            if (b.Length >= 6 &&
                b[0] == 0x47 && b[1] == 0x49 && b[2] == 0x46 && b[3] == 0x38 &&
                (b[4] == 0x37 || b[4] == 0x39) && b[5] == 0x61)
                return "image/gif";

            // BMP: BM
            if (b.Length >= 2 && b[0] == 0x42 && b[1] == 0x4D) return "image/bmp";

            // TIFF: II*\0 (Intel little-endian) or MM\0* (Motorola big-endian)
            if (b.Length >= 4 &&
                ((b[0] == 0x49 && b[1] == 0x49 && b[2] == 0x2A && b[3] == 0x00) ||
                 (b[0] == 0x4D && b[1] == 0x4D && b[2] == 0x00 && b[3] == 0x2A)))
                return "image/tiff";

            // HEIC: 'ftyp' at offset 4, then a recognized brand at offset 8.
            if (b.Length >= 12 &&
                b[4] == 0x66 && b[5] == 0x74 && b[6] == 0x79 && b[7] == 0x70)
            {
                // The brand is the four ASCII bytes at offset 8; any other brand falls through to
                // the ZIP test and then to null.
                string brand = System.Text.Encoding.ASCII.GetString(b, 8, 4);
                if (brand == "heic" || brand == "heix" || brand == "mif1" || brand == "msf1")
                    return "image/heic";
            }

            // ZIP: PK\3\4 — covers .zip and OOXML containers (.docx/.xlsx/.pptx)
            if (b.Length >= 4 &&
                b[0] == 0x50 && b[1] == 0x4B && b[2] == 0x03 && b[3] == 0x04)
                return "application/zip";

            // Null makes AttachFromS3Key delete the object and reject it as an unsupported type.
            return null;
        }

        /// <summary>
        /// Example: "application/pdf" gives ".pdf"; null, empty or an unknown type such as
        /// "text/plain" gives ".bin".
        /// </summary>
        internal static string ExtForMime(string mime)
        {
            string ext;
            return (!string.IsNullOrEmpty(mime) && AllowedMime.TryGetValue(mime, out ext))
                ? ext
                : ".bin";
        }

        /// <summary>
        /// Looks only at the extension, ignoring case. The Office container extensions map to
        /// "application/zip", the same type that sniffing returns for those files, and unknown or
        /// missing extensions give null.
        /// </summary>
        internal static string GuessContentTypeFromFilename(string filename)
        {
            if (string.IsNullOrEmpty(filename)) return null;
            string ext = Path.GetExtension(filename).ToLowerInvariant();
            switch (ext)
            {
                case ".jpg": case ".jpeg": return "image/jpeg";
                case ".png":               return "image/png";
                case ".heic":              return "image/heic";
                case ".gif":               return "image/gif";
                case ".bmp":               return "image/bmp";
                case ".tif":  case ".tiff":return "image/tiff";
                case ".pdf":               return "application/pdf";
                case ".docx": case ".xlsx":
                case ".pptx": case ".zip": return "application/zip";
                default:                   return null;
            }
        }
    }
}
