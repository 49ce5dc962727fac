using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Diagnostics;
using System.Reflection;
using item.FenriVo.Translation;
using System.IO;
using IWshRuntimeLibrary;
namespace SymeZa
{
    /// <summary>
    /// Interaction logic for App.xaml
    /// </summary>
    public partial class App : Application
    {
        /// <summary>
        /// Folder of the running process's main module, set at the start of OnStartup. Every
        /// install path in this class is derived from it, so the helper methods must only run after
        /// it is set.
        /// </summary>
        private string UpdaterStartupDir = null;
        /// <summary>
        /// Holds only the file name of the entry assembly, without its folder, and is used to
        /// detect updater mode by name.
        /// </summary>
        private string CallingExe = null;
        /// <summary>
        /// Returns true whenever Application.Current is not an App instance, including when it is
        /// null.
        /// </summary>
        public static bool InDesignMode()
        {
            if (Application.Current is App)
                return false;
            else
                return true;
        }

        /// <summary>
        /// Picks the mode from the arguments and calls Shutdown once the dialog closes or the
        /// update steps finish. Arguments are matched as whole, case-sensitive elements, so -silent
        /// matches but -SILENT does not.
        /// </summary>
        protected override void OnStartup(StartupEventArgs e)
        {
            try
            {
                base.OnStartup(e);
                UpdaterStartupDir = System.IO.Path.GetDirectoryName(Process.GetCurrentProcess().MainModule.FileName);
                CallingExe = Path.GetFileName(Assembly.GetEntryAssembly().Location);

                // The name test is a substring match on the file name, so any entry file name
                // containing that text also takes the update path.
                if (e.Args.Contains("-Update") || CallingExe.Contains("item.FenriVo.Updater.exe"))
                {
                    // Failures in any update step are swallowed. The finally block still tries to
                    // start SymeZa.exe with -Delete, so the cleanup run follows even a partial
                    // copy.
                    try
                    {
                        KillAllOtherUpdateProcesses();
                        CopyNewUpdaterOverOldOne();
                        DeleteOldDirectories();
                    }
                    catch
                    { }
                    finally
                    {
                        StartUpdatedUpdater();
                    }
                }
                else if (e.Args.Contains("-Delete"))
                {
                    try
                    {
                        KillAllOtherUpdateProcesses();
                        DeleteUpdaterDirectory();
                    }
                    catch
                    { }
                    // The -Delete run always opens the window in non-silent mode, whether or not
                    // the cleanup succeeded.
                    new SymeZaApp(false).ShowDialog();
                }
                else
                {
                    try
                    {
                        // Older files are cleaned up on every normal start, and errors are ignored
                        // so that the window still opens.
                        DeleteOldDirectories();
                    }
                    catch
                    { }
                    if (e.Args.Contains("-Silent") || e.Args.Contains("-S") || e.Args.Contains("/Silent") ||
                        e.Args.Contains("/S") || e.Args.Contains("-silent") || e.Args.Contains("-s") ||
                        e.Args.Contains("/silent") || e.Args.Contains("/s"))
                    {
                        new SymeZaApp(true).ShowDialog();
                    }
                    else
                    {
                        new SymeZaApp(false).ShowDialog();
                    }
                }
                // Reached after ShowDialog returns or after the update steps. In the update path,
                // StartUpdatedUpdater may already have called Shutdown.
                Shutdown();
            }
            catch (Exception ex)
            {
                // The engine is initialized here before it translates the crash caption and text.
                // The message joins the translated text with the exception message, source and
                // stack trace, plus the inner exception message when there is one.
                TranslationEngine.Initialize();
                MessageBox.Show(TranslationEngine.Engine.TranslateString("Text_LoaderCrashedMsg") + "\r\n\r\nException: " + ex.Message + " Stack: " + ex.Source + "\r\n" + ex.StackTrace + "\r\n\r\n" + (ex.InnerException != null ? "InnerException: " + ex.InnerException.Message : ""),
                    TranslationEngine.Engine.TranslateString("Text_LoaderCrashed"), MessageBoxButton.OK, MessageBoxImage.Error);
                Shutdown();
            }
        }

        /// <summary>
        /// Ends every process whose name matches the current one, except this process, so they no
        /// longer hold files that are about to be overwritten or deleted. The one-second sleep
        /// gives the killed processes time to exit.
        /// </summary>
        private static void KillAllOtherUpdateProcesses()
        {
            Process[] AllUpdaterProcesses = Process.GetProcessesByName(Process.GetCurrentProcess().ProcessName);
            // When only this process is running, nothing is killed and no delay is added.
            if (AllUpdaterProcesses.Length > 1)
            {
                foreach (Process p in AllUpdaterProcesses)
                {
                    if (p.Id != Process.GetCurrentProcess().Id)
                        p.Kill();
                }
                System.Threading.Thread.Sleep(1000);
            }
        }

        /// <summary>
        /// Opens UpdateLog.txt with append set to false, so each update starts a fresh log; the
        /// later cleanup runs append to it.
        /// </summary>
        private void CopyNewUpdaterOverOldOne()
        {
            string InstallDir = UpdaterStartupDir.Replace("\\Updater", "").Replace("\\update", "");
            using (StreamWriter sw = new StreamWriter(InstallDir + @"\UpdateLog.txt", false))
            {
                sw.WriteLine("---------------- Replacing files in '" + InstallDir + "' with the files from '" + UpdaterStartupDir + " ----------------");
                int Count = 0;
                // Count is passed by ref, so the numbering of logged files continues across the
                // whole recursion.
                RecursivelyCopyDir(UpdaterStartupDir, sw, ref Count);

                string DelDir = InstallDir + @"\bin";
                sw.WriteLine("Deleting directory '" + DelDir + "'");
                // After copying, the bin folder under the install folder is removed.
                RecursivelyDeleteDir(DelDir, sw);
                sw.WriteLine("Update complete.");

                CreateShortcutOnDesktop(sw);

                sw.WriteLine("Starting '" + InstallDir + @"\SymeZa.exe'");
            }
        }

        /// <summary>
        /// Writes a .lnk file named item FenriVo Updater to the current user's desktop, pointing at
        /// SymeZa.exe in the install folder with the install folder as its working directory. Any
        /// failure is only written to the log.
        /// </summary>
        private void CreateShortcutOnDesktop(StreamWriter fs)
        {
            try
            {
                fs.WriteLine("---------------- Creating shortcut on desktop ----------------");

                string InstallDir = UpdaterStartupDir.Replace("\\Updater", "").Replace("\\update", "");
                string DesktopDir = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory);
                string sTargetPath = InstallDir + "\\SymeZa.exe";
                string sShortCutLinkPath = DesktopDir + "\\item FenriVo Updater.lnk";

                // create shell object
                Type oType = Type.GetTypeFromCLSID(new Guid("72C24DD5-D70A-438B-8A42-98424B88AFB8"));
                // The shell object is created late-bound from its class id. CreateShortcut is then
                // invoked through reflection, and its result is cast to IWshShortcut.
                object oShell = Activator.CreateInstance(oType);

                // create shortcut
                IWshShortcut oWshShortcut = (IWshShortcut)oType.InvokeMember("CreateShortcut", System.Reflection.BindingFlags.InvokeMethod, null, oShell, new[] { sShortCutLinkPath });
                oWshShortcut.Description = "item FenriVo Updater";
                oWshShortcut.IconLocation = sTargetPath.Replace('\\','/');
                oWshShortcut.WorkingDirectory = InstallDir;
                oWshShortcut.TargetPath = sTargetPath;
                oWshShortcut.Save();

                fs.WriteLine("Linked: '" + sShortCutLinkPath + "' to '" + sTargetPath + "'");
            }
            catch (Exception ex)
            {
                fs.WriteLine("CreateShortcutOnDesktop Exception: " + ex.Message);
            }
        }

        private static void RecursivelyCopyDir(string NewUpdaterDir, StreamWriter fs, ref int count)
        {
            try
            {
                string[] SubDirs = Directory.GetDirectories(NewUpdaterDir);
                foreach (string dir in SubDirs)
                {
                    RecursivelyCopyDir(dir, fs, ref count);
                }
                string[] Files = Directory.GetFiles(NewUpdaterDir);
                foreach (string file in Files)
                {
                    // The count is incremented before the copy, so a file that fails still takes a
                    // number in the log.
                    count++;
                    try
                    {
                        string DestinationFileLong = file.Replace("\\Updater", "").Replace("\\update", "");

                        if (!Directory.Exists(Path.GetDirectoryName(DestinationFileLong)))
                        {
                            try
                            {
                                Directory.CreateDirectory(Path.GetDirectoryName(DestinationFileLong));
                            }
                            catch (Exception)
                            { }
                        }
                        fs.WriteLine(count + ". Updating '" + DestinationFileLong + "'");
                        // Existing destination files are overwritten.
                        File.Copy(file, DestinationFileLong, true);
                    }
                    catch (Exception ex)
                    {
                        fs.WriteLine("Exception copying file '" + file + "': " + ex.Message);
                    }
                }
            }
            catch (Exception)
            { }
        }

        /// <summary>
        /// Deletes a folder tree bottom-up, passing each file to DeleteFile except any path
        /// containing \bin\Interop.USBIOCOMLib.dll. When that file is present, the folder is
        /// deleted non-recursively, which throws while the folder still holds files, and the
        /// exception is only logged. A missing DirPath makes GetDirectories throw, and the outer
        /// catch then returns without logging.
        /// </summary>
        private static void RecursivelyDeleteDir(string DirPath, StreamWriter fs)
        {
            try
            {
                string[] SubDirs = Directory.GetDirectories(DirPath);
                bool Recursive = true;
                foreach (string dir in SubDirs)
                {
                    RecursivelyDeleteDir(dir, fs);
                }
                
                string[] Files = Directory.GetFiles(DirPath);
                foreach (string FilePath in Files)
                {
                    if (!FilePath.Contains("\\bin\\Interop.USBIOCOMLib.dll"))
                        DeleteFile(FilePath, fs);
                    else
                        Recursive = false;
                }

                try
                {
                    Directory.Delete(DirPath, Recursive);
                }
                catch (Exception ex)
                {
                    fs.WriteLine("Exception deleting directory '" + DirPath + "': " + ex.Message);
                }
            }
            catch (Exception)
            { }
        }

        /// <summary>
        /// Renames the file to the same name plus .del and then deletes that name. File.Delete does
        /// not throw for a missing file, but other failures, such as a locked file, are logged.
        /// </summary>
        private static void DeleteFile(string FilePath, StreamWriter fs)
        {
            try
            {
                if(!FilePath.EndsWith(".del") && File.Exists(FilePath))
                    File.Move(FilePath, FilePath + ".del");
                File.Delete(FilePath + ".del");
            }
            catch (Exception ex)
            {
                fs.WriteLine("Exception deleting file '" + FilePath + "': " + ex.Message);
            }
        }

        /// <summary>
        /// Runs in -Delete mode, started from SymeZa.exe in the install folder, so the derived
        /// install folder is the startup folder itself. It appends to the log and removes both the
        /// Updater and update subfolders.
        /// </summary>
        private void DeleteUpdaterDirectory()
        {
            string InstallDir = UpdaterStartupDir.Replace("\\Updater", "").Replace("\\update", "");

            using (StreamWriter sw = new StreamWriter(InstallDir + "\\UpdateLog.txt", true))
            {
                sw.WriteLine("---------------- Starting to clean up updater directories and files ----------------");

                string FileOrDir = InstallDir + "\\Updater";
                sw.WriteLine("Deleting directory '" + FileOrDir + "'");
                RecursivelyDeleteDir(FileOrDir, sw);

                FileOrDir = InstallDir + "\\update";
                sw.WriteLine("Deleting directory '" + FileOrDir + "'");
                RecursivelyDeleteDir(FileOrDir, sw);

                sw.WriteLine("Cleanup complete.");
            }
        }

        /// <summary>
        /// Does nothing unless at least one of the listed older files, or its .del form, exists. If
        /// one does, it removes the update, bin, backup and dpinst folders and then the listed
        /// single files, logging each step before it is attempted.
        /// </summary>
        private void DeleteOldDirectories()
        {
            string InstallDir = UpdaterStartupDir.Replace("\\Updater", "").Replace("\\update", "");
            if (System.IO.File.Exists(InstallDir + "\\bin\\TriniDat.AFW.Shared.dll") ||
                System.IO.File.Exists(InstallDir + "\\bin\\TriniDat.AFW.Shared.dll.del") ||
                System.IO.File.Exists(InstallDir + "\\bin\\item.FenriVo.exe") ||
                System.IO.File.Exists(InstallDir + "\\bin\\item.FenriVo.exe.del") ||
                System.IO.File.Exists(InstallDir + "\\Ionic.Zip.Reduced.dll") ||
                System.IO.File.Exists(InstallDir + "\\item.FenriVo.Updater.exe") ||
                System.IO.File.Exists(InstallDir + "\\item.FenriVo.Loader.exe") ||
                System.IO.File.Exists(InstallDir + "\\item.FenriVo.Loader.exe.config") ||
                System.IO.File.Exists(InstallDir + "\\Ionic.Zip.Reduced.dll.del") ||
                System.IO.File.Exists(InstallDir + "\\item.FenriVo.Updater.exe.del") ||
                System.IO.File.Exists(InstallDir + "\\item.FenriVo.Loader.exe.del") ||
                System.IO.File.Exists(InstallDir + "\\item.FenriVo.Loader.exe.config.del")
                )
            {
                using (StreamWriter sw = new StreamWriter(InstallDir + "\\UpdateLog.txt", true))
                {
                    sw.WriteLine("---------------- Starting to clean up old updater directories and files ----------------");

                    string FileOrDir = InstallDir + "\\update";
                    sw.WriteLine("Deleting directory '" + FileOrDir + "'");
                    RecursivelyDeleteDir(FileOrDir, sw);

                    FileOrDir = InstallDir + "\\bin";
                    sw.WriteLine("Deleting directory '" + FileOrDir + "'");
                    RecursivelyDeleteDir(FileOrDir, sw);

                    FileOrDir = InstallDir + "\\backup";
                    sw.WriteLine("Deleting directory '" + FileOrDir + "'");
                    RecursivelyDeleteDir(FileOrDir, sw);

                    FileOrDir = InstallDir + "\\dpinst";
                    sw.WriteLine("Deleting directory '" + FileOrDir + "'");
                    RecursivelyDeleteDir(FileOrDir, sw);

                    FileOrDir = InstallDir + "\\item.FenriVo.Loader.exe";
                    sw.WriteLine("Deleting file '" + FileOrDir + "'");
                    DeleteFile(FileOrDir, sw);

                    FileOrDir = InstallDir + "\\item.FenriVo.Loader.exe.config";
                    sw.WriteLine("Deleting file '" + FileOrDir + "'");
                    DeleteFile(FileOrDir, sw);

                    FileOrDir = InstallDir + "\\Ionic.Zip.Reduced.dll";
                    sw.WriteLine("Deleting file '" + FileOrDir + "'");
                    DeleteFile(FileOrDir, sw);

                    FileOrDir = InstallDir + "\\item.FenriVo.Updater.exe";
                    sw.WriteLine("Deleting file '" + FileOrDir + "'");
                    DeleteFile(FileOrDir, sw);

                    FileOrDir = InstallDir + "\\bin\\item.FenriVo.exe";
                    sw.WriteLine("Deleting file '" + FileOrDir + "'");
                    DeleteFile(FileOrDir, sw);

                    sw.WriteLine("Cleanup complete.");
                }
            }
        }

        /// <summary>
        /// Starts SymeZa.exe from the install folder with -Delete and then shuts this instance
        /// down. If the file is missing or Start throws, nothing happens here, and the Shutdown
        /// call in OnStartup ends the run.
        /// </summary>
        private void StartUpdatedUpdater()
        {
            string InstallDir = UpdaterStartupDir.Replace("\\Updater", "").Replace("\\update", "");
            string UpdatedUpdaterPath = InstallDir + "\\SymeZa.exe";
            if (System.IO.File.Exists(UpdatedUpdaterPath))
            {
                Process p = new Process();
                p.StartInfo.FileName = UpdatedUpdaterPath;
                p.StartInfo.Arguments = "-Delete";
                p.StartInfo.CreateNoWindow = false;
                p.StartInfo.UseShellExecute = false;
                p.StartInfo.WindowStyle = ProcessWindowStyle.Normal;
                // The working directory is set to the install folder, which is the folder the
                // -Delete run works in.
                p.StartInfo.WorkingDirectory = InstallDir;
                try
                {
                    p.Start();
                    Shutdown();
                }
                catch (Exception)
                { }
            }
        }
    }
}
