using System;
using System.IO;
using System.Runtime.CompilerServices;

namespace PaymentGateway{
    /// <summary>
    /// The File class is used to create files and obtain information about files.
    /// </summary>
    internal sealed class TempFile{
        /// <summary>
        /// Instantiate a new File.
        /// </summary>
        /// <param name="pathname">The pathname for the file.</param>
        internal TempFile(String pathname){
            // An empty path or one FileInfo rejects leaves fileInfo null, so the query methods
            // return empty, false or 0 rather than throwing.
            path = pathname;
            if(pathname.Equals(""))
                fileInfo = null;
            else{
                try{
                    fileInfo = new FileInfo(pathname);
                }
                catch(Exception){
                    fileInfo = null;
                }
            }
            // Built up front and thrown later by GetFullPath when there is no FileInfo.
            notFoundException = new FileNotFoundException("File " + pathname + " not found.");
        }

        private System.IO.FileInfo fileInfo;
        private String path;
        private FileNotFoundException notFoundException = null;

        /// <summary>
        /// Return the filename (with extension).
        /// </summary>
        /// <returns>The filename portion of the full pathname.</returns>
        internal String GetName(){
            if(fileInfo == null)
                return "";
            else return fileInfo.Name;
        }

        /// <summary>
        /// Check if the file exists.
        /// </summary>
        /// <returns>True if the file exists.</returns>
        internal bool Exists(){
            // FileInfo.Exists is false for directories, so the directory check is needed to report
            // them as existing.
            if(fileInfo == null)
                return false;
            else return (fileInfo.Exists || IsDirectory());
        }

        /// <summary>
        /// Delete this file.
        /// </summary>
        /// <returns>True if the file no longer exists at the end of this method.</returns>
        internal bool Delete(){
            // Any failure, including a null fileInfo or a non-empty directory, is reported as
            // false instead of thrown.
            try{
                if(IsDirectory())
                    Directory.Delete(fileInfo.FullName);
                else {
                    fileInfo.Delete();
                }
                return true;
            }
            catch (Exception){
                return false;
            }
        }

        /// <summary>
        /// Return the length of the file.
        /// </summary>
        /// <returns>Length of the file in bytes.</returns>
        internal long Length(){
            try{
                // A missing file or null fileInfo yields 0.
                return fileInfo.Length;
            }
            catch(Exception){
                return 0;
            }
        }

        /// <summary>
        /// Create a new temp file in the given directory,
        /// or if no path is given, in the system temporary file directory.
        /// </summary>
        /// <param name="directory">Directory in which to create the file or blank for default.</param>
        /// <returns>Temp file.</returns>
        internal static TempFile CreateTemp(String directory){
            String fileName = null;
            // Path.GetTempFileName creates the file on disk; the directory branch only builds a
            // random name and creates nothing.
            if(String.IsNullOrEmpty(directory))
                fileName = Path.GetTempFileName();
            else
                fileName = Path.Combine(directory, Path.GetRandomFileName());
            return new TempFile(fileName);
        }

        /// <summary>
        /// Create a new file atomically.
        /// </summary>
        /// <returns>True if this file was created, and false if the file already exists in the path provided. </returns>
        /// 	<exception cref="IOException">when there is an error during file creation.</exception>
        internal bool CreateNewFile(){
            // Uses cached FileInfo state, which may be stale; FileMode.CreateNew below is the real
            // atomic check.
            if(fileInfo.Exists) return false;
            try{
                new System.IO.FileStream(fileInfo.FullName, FileMode.CreateNew).Close();
                return true;
            }
            catch(System.IO.IOException e){
                // On failure the state is refreshed: if the file appeared meanwhile, another
                // creator won the race and false is returned.
                fileInfo.Refresh();
                if(fileInfo.Exists)
                    return false;
                throw e;
            }
        }

        /// <summary>
        /// Returns the file's absolute pathname.
        /// </summary>
        /// <returns>The absolute pathname for this file.</returns>
        internal String GetFullPath(){
            if (fileInfo == null)
                throw notFoundException;
            return fileInfo.FullName;
         }

        /// <summary>
        /// Returns the file's absolute pathname.
        /// </summary>
        /// <returns>Either the absolute path of the File or the path as given if the file is not set.</returns>
        internal String GetPath(){
            if(fileInfo != null){
                return fileInfo.FullName;
            }else{
                return path;
            }
        }

        /// <summary>
        /// Checks if this File contains a directory.
        /// </summary>
        /// <returns>True if this File contains a directory.</returns>
        internal bool IsDirectory(){
            if(fileInfo == null)
                return false;
            return Directory.Exists(fileInfo.FullName);
        }

        /// <summary>
        /// If the path has an extension, creates all the directories in the path EXCLUDING
        /// the last item. Otherwise creates all directories including the last item.
        /// </summary>
        /// <returns>True if the directories are created.</returns>
        internal bool CreateDirectories(){
            try{
                // A path with an extension is treated as a file, so only its parent directory is
                // created; e.g. "a/b/c.txt" creates "a/b".
                if(System.IO.Path.HasExtension(fileInfo.FullName)){
                    Directory.CreateDirectory(Path.GetDirectoryName(fileInfo.FullName));
                }
                else{
                    Directory.CreateDirectory(Path.GetFullPath(fileInfo.FullName));
                }
            }
            catch (Exception){
                return false;
            }
            return true;
        }

        internal static Stream OpenStream(String fileName, FileMode mode, FileAccess access, FileShare share) {
            return new FileStream(fileName, mode, access, share);
        }
    }
}
