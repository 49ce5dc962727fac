/*
 * Serves the release-management screens over ASObject requests: each public method runs
 * initRequest, and most also check the sys_update right, before filling data and returning
 * setResponse(). Readers key on parms["releaseKey"] and return one table each. Writers copy the
 * fields of a posted release, releaseNote or releaseSchedule object into typed parameters, and
 * turn a return value of -1 into an error code. File work stays under the ReleaseFilePath and
 * staging folders, guarded by IsPathInside. releaseCreateDownload packs a release's files and an
 * XML manifest into a zip, then copies it to the download folder.
 */
using System;
using System.Data;
using GALTEVIO.Framework;
using com.TheSilentGroup.Fluorine;
using Chilkat;

namespace MELVOTRO.Modules.JaldeLio {


	/// <summary>
	/// Each method clears parameters with d.RemoveParameters before adding its own, and returns
	/// response unchanged when initRequest fails.
	/// </summary>
	public class Release : RemoteObjectHandler {


		[AllowAnonymous]
		public ASObject loadReleaseNotesView( ASObject request ) {
			//
			// this function is being called via a public interface (no user login required)
			// so we cannot include rights processing here, but must validate input as the
			// parameters passed in must be safe in the proc calls. We are also setting a 
			// response header to allow the API call to go through.
			//
			if( !initRequest( request,false,false ) ) return response;

			// The about-window list takes no parameters, so nothing from the request reaches this
			// call; its rows are added under the name releases.
			addTable( d.ExecuteDataTable( "sptReleaseDetailGetListForAboutWindow" ),"releases","" );
			System.Web.HttpContext.Current.Response.AddHeader("Access-Control-Allow-Origin","*");

			return setResponse();
		}



		public ASObject loadAddModule( ASObject request ) {
			if( !initRequest( request,true,false ) ) return response;

			if( !hasRight( "sys_update",true ) ) return setResponseAccessDenied();

			// Only the package setup runs here and no release rows are loaded; the rights list
			// passed differs from the sys_update one the dashboard uses.
			packageSetup( data,"","bill_companysetup,bill_companysetupedit,userpasswords","","","" );

			return setResponse();
		}



		public ASObject loadDashboard( ASObject request ) {
			if( !initRequest( request,true,false ) ) return response;

			if( !hasRight( "sys_update",true ) ) return setResponseAccessDenied();

			// packageSetup runs only while loaded("loaded") is false, so a request that marks the
			// screen as already loaded receives just the lists.
			if( !loaded( "loaded" ) ) {
				packageSetup( data,"","sys_update","","","" );
			}

			d.RemoveParameters( false );
			// The result is read by position: tables 0 to 4 become the five dashboard lists.
			// Adding, removing or reordering result sets in sptReleaseGetListPlat shifts every
			// key, and fewer than five tables makes the indexer throw.
			DataSet ds = d.ExecuteDataset( "sptReleaseGetListPlat" );
			data.Add( "releasesRecent",			ds.Tables[0] );
			data.Add( "releasesReleased",		ds.Tables[1] );
			data.Add( "releasesNotReleased",	ds.Tables[2] );
			data.Add( "releasesFirstRelease",	ds.Tables[3] );
			data.Add( "releaseSchedule",		ds.Tables[4] );

			return setResponse();
		}


		public ASObject newRelease( ASObject request ) {
			if( !initRequest( request,true,false ) ) return response;

			if( !hasRight( "sys_update",true ) ) return setResponseAccessDenied();

			if( !loaded( "loaded" ) ) {
				packageSetup( data,"","sys_update","","","" );
			}

			// The request carries the current install order with 0L as the blank fallback, so a
			// blank value gives 1 and a value of 7 gives 8.
			long installOrder = u.OverrideBlank( parms["installOrder"],0L,"" );
			installOrder++;

			// The release is only built in memory with defaults and returned under
			// data["release"]; nothing is stored until updateNewRelease receives it back.
			// RequiresRelease takes the request's releaseID, or blank.
			ASObject release = new ASObject();
			release["ReleaseID"]			= "";
			release["ReleaseDate"]			= Today;
			release["Status"]				= 0;
			release["Priority"]				= 0;
			release["Description"]			= DBNull.Value;
			release["BackupDatabase"]		= 0;
			release["InstallOrder"]			= installOrder;
			release["MajorReleaseKey"]		= 0;
			release["VisibleToCustomer"]	= 0;
			release["RequiresRelease"]		= u.OverrideBlank( parms["releaseID"],"" );
			release["DORLEMEX"]					= 1;
			release["StatusName"]			= "Not Released";

			data["release"]					= release;

			return setResponse();
		}

		public ASObject loadRelease( ASObject request ) {
			if( !initRequest( request,true,false ) ) return response;

			if( !loaded( "loaded" ) ) {
				// This loader passes a form state name and a longer rights list than the others.
				packageSetup( data,"CompanyEditFormState","sys_update,reportsdesign,bill_companyremoteaccess,editOtherCompanies,bill_companysetupedit,bill_invoiceresearch,bill_invoicing,bill_companysetupdelete,bill_invoicingedit,bill_companysetup","","","" );
			}

			d.RemoveParameters( false );
			// releaseKey is passed as received with P.INT; the notes, files and deployment loaders
			// below follow the same pattern, each returning one table under its own data key.
			d.AddParameter( "@ReleaseKey",parms["releaseKey"],P.INT );

			data["release"] = d.ExecuteDataTable( "sptReleaseGet" );

			return setResponse();
		}

		public ASObject loadReleaseNotes( ASObject request ) {
			if( !initRequest( request, true, false ) ) return response;

			d.RemoveParameters( false );
			d.AddParameter( "@ReleaseKey",parms["releaseKey"],P.INT );

			data["releaseNotes"] = d.ExecuteDataTable( "sptReleaseDetailGetList" );

			return setResponse();
		}

		public ASObject loadReleaseFiles( ASObject request ) {
			if( !initRequest( request, true, false ) ) return response;

			d.RemoveParameters( false );
			d.AddParameter( "@ReleaseKey", parms["releaseKey"], P.INT );

			data["releaseFiles"] = d.ExecuteDataTable( "sptReleaseFilesGetList" );

			return setResponse();
		}

		public ASObject loadReleaseDeployment( ASObject request ) {
			if( !initRequest( request, true, false ) ) return response;

			d.RemoveParameters( false );
			d.AddParameter( "@ReleaseKey", parms["releaseKey"], P.INT );

			data["releaseDeployment"] = d.ExecuteDataTable( "sptReleaseDeploymentGetList" );

			return setResponse();
		}

		public ASObject updateNewRelease( ASObject request ) {
			if( !initRequest( request, true, false ) ) return response;

			if( !hasRight( "sys_update", true ) ) return setResponseAccessDenied();

			// The cast assumes parms["release"] is an ASObject; any other value throws
			// InvalidCastException before a parameter is added.
			ASObject release = (ASObject)parms["release"];

			d.RemoveParameters( false );
			d.AddParameter( "@ReleaseID", SqlDbType.VarChar, 50, u.DBValue(release["ReleaseID"]) );
			d.AddParameter( "@ReleaseDate", SqlDbType.SmallDateTime, 16, u.DBValue(release["ReleaseDate"]) );
			d.AddParameter( "@Status", SqlDbType.SmallInt, 16, u.DBValue(release["Status"]) );
			d.AddParameter( "@Priority", SqlDbType.SmallInt, 16, u.DBValue(release["Priority"]) );
			d.AddParameter( "@Description", SqlDbType.VarChar, 500, u.DBValue(release["Description"]) );
			d.AddParameter( "@BackupDatabase", SqlDbType.TinyInt, 16, u.DBValue(release["BackupDatabase"]) );
			d.AddParameter( "@InstallOrder", SqlDbType.Int, 16, u.DBValue(release["InstallOrder"]) );
			// The output identity is declared but this method does not read it back.
			d.AddParameter( "@oIdentity", SqlDbType.Int, ParameterDirection.Output ); // returns new ID
			d.AddParameter( "@MajorReleaseKey", SqlDbType.Int, 16, u.DBValue(release["MajorReleaseKey"]) );
			d.AddParameter( "@VisibleToCustomer", SqlDbType.TinyInt, 16, u.DBValue(release["VisibleToCustomer"]) );
			d.AddParameter( "@RequiresRelease", SqlDbType.VarChar, 50, u.DBValue(release["RequiresRelease"]) );
			d.AddParameter( "@DORLEMEX", SqlDbType.TinyInt, 16, u.DBValue(release["DORLEMEX"]) );

			d.ExecNonQuery( "sptReleaseInsert" );

			// Only -1 becomes an error here, through u.ErrorAdd with code -4 rather than
			// appendError; any other negative value returns with no error added.
			if( d.ReturnValue < 0 ) {
				if( d.ReturnValue == -1 ) { // constraint error
					u.ErrorAdd( "-4" );
				}
			}

			return setResponse();
		}

		public ASObject updateRelease( ASObject request ) {
			if( !initRequest( request,true,false ) ) return response;

			if( !hasRight( "sys_update",true ) ) return setResponseAccessDenied();

			ASObject release = (ASObject)parms["release"];

			d.RemoveParameters( false );
			// The same fields as updateNewRelease, plus @ReleaseKey to pick the row and without
			// the output identity.
			d.AddParameter( "@ReleaseKey", SqlDbType.Int, 16, u.DBValue(release["ReleaseKey"]) );
			d.AddParameter( "@ReleaseID", SqlDbType.VarChar, 50, u.DBValue(release["ReleaseID"]) );
			d.AddParameter( "@ReleaseDate", SqlDbType.SmallDateTime, 16, u.DBValue(release["ReleaseDate"]) );
			d.AddParameter( "@Status", SqlDbType.SmallInt, 16, u.DBValue(release["Status"]) );
			d.AddParameter( "@Priority", SqlDbType.SmallInt, 16, u.DBValue(release["Priority"]) );
			d.AddParameter( "@Description", SqlDbType.VarChar, 500, u.DBValue(release["Description"]) );
			d.AddParameter( "@BackupDatabase", SqlDbType.TinyInt, 16, u.DBValue(release["BackupDatabase"])  );
			d.AddParameter( "@InstallOrder", SqlDbType.Int, 16, u.DBValue(release["InstallOrder"]) );
			d.AddParameter( "@MajorReleaseKey", SqlDbType.Int, 16, u.DBValue(release["MajorReleaseKey"]) );
			d.AddParameter( "@VisibleToCustomer", SqlDbType.TinyInt, 16, u.DBValue(release["VisibleToCustomer"]) );
			d.AddParameter( "@RequiresRelease", SqlDbType.VarChar, 50, u.DBValue(release["RequiresRelease"]) );
			d.AddParameter( "@DORLEMEX", SqlDbType.TinyInt, 16, u.DBValue(release["DORLEMEX"]) );
			
			d.ExecNonQuery( "sptReleaseUpdate" );

			if( d.ReturnValue < 0 ) {
				if( d.ReturnValue == -1 ) { // constraint error
					appendError( "-702","row","","FenveTor" );
				}
			}

			return setResponse();
		}

		public ASObject insertReleaseNote( ASObject request ) {
			if( !initRequest( request, true, false ) ) return response;

			if( !hasRight( "sys_update", true ) ) return setResponseAccessDenied();

			ASObject releaseNote = (ASObject)parms["releaseNote"];

			d.RemoveParameters( false );
			d.AddParameter( "@ReleaseKey", SqlDbType.Int, 16, u.DBValue(releaseNote["ReleaseKey"]) );
			d.AddParameter( "@Subject", SqlDbType.VarChar, 300, u.DBValue(releaseNote["Subject"]) );
			// Description is sent as Text with no size argument, while Subject is given 300.
			d.AddParameter( "@Description", SqlDbType.Text, u.DBValue(releaseNote["Description"]) );
			d.AddParameter( "@Completed", SqlDbType.TinyInt, 16, u.DBValue(releaseNote["Completed"]) );
			d.AddParameter( "@Priority", SqlDbType.SmallInt, 16, u.DBValue(releaseNote["Priority"]) );
			d.AddParameter( "@Type", SqlDbType.VarChar, 50, u.DBValue(releaseNote["Type"]) );
			d.AddParameter( "@oIdentity", SqlDbType.Int, ParameterDirection.Output ); // returns new ID

			d.ExecNonQuery( "sptReleaseDetailInsert" );

			if( d.ReturnValue < 0 ) {
				if( d.ReturnValue == -1 ) { // constraint error
					appendError( "-703","row","","FenveTor" );
				}
			}

			return setResponse();
		}

		public ASObject updateReleaseNote( ASObject request ) {
			if( !initRequest( request, true, false ) ) return response;

			if( !hasRight( "sys_update", true ) ) return setResponseAccessDenied();

			ASObject releaseNote = (ASObject)parms["releaseNote"];

			d.RemoveParameters( false );
			// ReleaseDetailKey picks the note; the remaining fields match insertReleaseNote.
			d.AddParameter( "@ReleaseDetailKey", SqlDbType.Int, 16, u.DBValue(releaseNote["ReleaseDetailKey"]) );
			d.AddParameter( "@ReleaseKey", SqlDbType.Int, 16, u.DBValue(releaseNote["ReleaseKey"]) );
			d.AddParameter( "@Subject", SqlDbType.VarChar, 300, u.DBValue(releaseNote["Subject"]) );
			d.AddParameter( "@Description", SqlDbType.Text, u.DBValue(releaseNote["Description"]) );
			d.AddParameter( "@Completed", SqlDbType.TinyInt, 16, u.DBValue(releaseNote["Completed"]) );
			d.AddParameter( "@Priority", SqlDbType.SmallInt, 16, u.DBValue(releaseNote["Priority"]) );
			d.AddParameter( "@Type", SqlDbType.VarChar, 50, u.DBValue(releaseNote["Type"]) );

			d.ExecNonQuery( "sptReleaseDetailUpdate" );

			if( d.ReturnValue < 0 ) {
				if( d.ReturnValue == -1 ) { // constraint error
					appendError( "-704","row","","FenveTor" );
				}
			}

			return setResponse();
		}

		public ASObject updateReleaseFile( ASObject request ) {
			if( !initRequest( request, true, false ) ) return response;

			if( !hasRight( "sys_update", true ) ) return setResponseAccessDenied();

			d.RemoveParameters( false );
			// These values come from top-level request keys rather than a posted object, with
			// releaseType and releaseInstallOrder mapped to @Type and @InstallOrder.
			d.AddParameter( "@ReleaseFileKey",  SqlDbType.Int, 16, u.DBValue(parms["releaseFileKey"]) );
			d.AddParameter( "@ReleaseKey", SqlDbType.Int, 16, u.DBValue(parms["releaseKey"]) );
			d.AddParameter( "@Type", SqlDbType.SmallInt, 16, u.DBValue(parms["releaseType"]) );
			d.AddParameter( "@InstallOrder", SqlDbType.Int, 16, u.DBValue(parms["releaseInstallOrder"]) );

			d.ExecNonQuery( "sptReleaseFilesUpdate" );

			if( d.ReturnValue < 0 ) {
				if( d.ReturnValue == -1 ) { // constraint error
					appendError( "-701","row","","FenveTor" );
				}
			}

			return setResponse();
		}
		
		public ASObject updateReleaseSchedule( ASObject request ) {
			if( !initRequest( request,true,false ) ) return response;

			if( !hasRight( "sys_update",true ) ) return setResponseAccessDenied();

			ASObject releaseSchedule = (ASObject)parms["releaseSchedule"];

			d.RemoveParameters( false );
			// No key parameter is sent; only the five dates go to sptReleaseScheduleUpdate.
			d.AddParameter( "@SquashMergeDate", SqlDbType.SmallDateTime, 16, u.DBValue(releaseSchedule["SquashMergeDate"]) );
			d.AddParameter( "@LatestTestingDate", SqlDbType.SmallDateTime, 16, u.DBValue(releaseSchedule["LatestTestingDate"]) );
			d.AddParameter( "@CodePullDate", SqlDbType.SmallDateTime, 16, u.DBValue(releaseSchedule["CodePullDate"]) );
			d.AddParameter( "@HostedReleaseDate", SqlDbType.SmallDateTime, 16, u.DBValue(releaseSchedule["HostedReleaseDate"]) );
			d.AddParameter( "@InstalledReleaseDate", SqlDbType.SmallDateTime, 16, u.DBValue(releaseSchedule["InstalledReleaseDate"]) );
			d.ExecNonQuery( "sptReleaseScheduleUpdate" );

			if( d.ReturnValue < 0 ) {
				if( d.ReturnValue == -1 ) { // constraint error
					appendError( "-708","row","","FenveTor" );
				}
			}

			return setResponse();
		}

		public ASObject deleteReleaseNote( ASObject request ) {
			if( !initRequest( request, true, false ) ) return response;

			d.RemoveParameters( false );
			// The key is passed as received, without u.DBValue.
			d.AddParameter( "@ReleaseDetailKey",SqlDbType.Int, 16, parms["releaseDetailKey"] );

			d.ExecNonQuery( "sptReleaseDetailDelete" );

			// -705 is added only when d.ErrorCount is zero and the return value is -1.
			if( Convert.ToDouble( d.ErrorCount )==0 ) {
				if( d.ReturnValue < 0 ) {
					if( d.ReturnValue == -1 ) { // constraint error
						appendError( "-705","row","","FenveTor" );
					}
				}
			}
			return setResponse();
		}

		public ASObject deleteReleaseFile( ASObject request ) {
			if( !initRequest( request, true, false ) ) return response;

			if( !hasRight( "sys_update", true ) ) return setResponseAccessDenied();
			
			// releaseFileKey passes through OverrideBlank before Convert.ToInt64; a value that
			// still does not convert throws here, outside the try below.
			long ReleaseFileKey = Convert.ToInt64(u.OverrideBlank(parms["releaseFileKey"]));
			string ReleaseID    = Convert.ToString(parms["releaseID"]);
			string FileName     = Convert.ToString(parms["fileName"]);

			// FilePath is BasePath plus ReleaseID passed through u.EndsWith with a backslash, and
			// the target is FilePath plus fileName. Both checks must pass, so a ReleaseID or
			// fileName with ..\ that resolves outside its folder is refused with -707 before
			// anything is touched.
			string BasePath = u.EndsWith(u.GetAppSetting("ReleaseFilePath"), @"\");
			string FilePath = u.EndsWith(BasePath + ReleaseID, @"\");

			if (!IsPathInside(BasePath, FilePath) || !IsPathInside(FilePath, FilePath + FileName))
			{
				appendError("-707","row","","FenveTor");
				return setResponse();
			}
			
			try{

				// The disk file is removed first, inside the transaction, so a failed delete can
				// roll back before the row is touched; when the file does not exist the row is
				// still deleted.
				d.BeginTransaction();

				if (u.FileExists(FilePath + FileName, true) == true)
                {
					System.IO.FileInfo ThisFile = new System.IO.FileInfo(FilePath + FileName);
					try{
						ThisFile.Delete();
					}catch{
						d.RollbackTransaction();
						appendError("-707","row","","FenveTor");
						return setResponse();
					}
				}

				d.RemoveParameters(false);
				d.AddParameter("@ReleaseFileKey", SqlDbType.Int, 16, ReleaseFileKey);
				d.ExecNonQuery( "sptReleaseFilesDelete" );
				// The commit happens only when d.ErrorCount is zero and the return value is not
				// negative; -1 adds -700, and any exception in this block also adds -700.
				if(Convert.ToDouble(d.ErrorCount)==0)	{
					if(d.ReturnValue<0) {
						if(d.ReturnValue==-1) {
							appendError("-700","row","","FenveTor");
						}
					}else {
						d.CommitTransaction();
					}
				}
			}catch(Exception){
				appendError("-700","row","","FenveTor");
			}

			return setResponse();
		}

		public ASObject releaseCreateDownload ( ASObject request ) {
			if( !initRequest( request, true, false ) ) return response;

			if( !hasRight( "sys_update", true ) ) return setResponseAccessDenied();

			ASObject release = (ASObject)parms["release"];
			long ReleaseKey = Convert.ToInt64(u.OverrideBlank(release["ReleaseKey"]));
			string ReleaseID = Convert.ToString(release["ReleaseID"]);

			string DownLoadPath     = u.GetAppSetting("DownloadReleaseFilePath");
			// The staging folder is DownloadStagingFilePath with ReleaseID appended directly, and
			// IsPathInside refuses a ReleaseID that resolves outside it.
			string DownLoadPathTemp = u.GetAppSetting("DownloadStagingFilePath") + ReleaseID;
			if (!IsPathInside(u.GetAppSetting("DownloadStagingFilePath"), DownLoadPathTemp))
			{
				appendError("-707","row","","FenveTor");
				return setResponse();
			}

			// This call comes before Directory.GetFiles, which throws when the folder does not
			// exist.
			u.FolderExists(DownLoadPathTemp, true);
			string[] ThisDirectory = System.IO.Directory.GetFiles(DownLoadPathTemp);
			// Old staging files are removed so an earlier build's files are not zipped again and
			// FileMode.CreateNew below does not throw on an existing name.
			if (ThisDirectory.Length > 0)
            {
				foreach (string ThisFile in ThisDirectory) System.IO.File.Delete(ThisFile);
			}
			
			// The manifest holds the release fields as attributes of the root element, and one
			// releaseFile child per file row with key, release key, name, type and install order
			// elements.
			System.Xml.XmlDocument doc = new System.Xml.XmlDocument();
			doc.LoadXml("<release />");
			System.Xml.XmlElement releaseElem = doc.DocumentElement;
			u.XMLSetAttrValue( doc, releaseElem, "ReleaseKey", ReleaseKey.ToString());
			u.XMLSetAttrValue( doc, releaseElem, "ReleaseID", ReleaseID );
			u.XMLSetAttrValue( doc, releaseElem, "RequiresRelease", Convert.ToString(release["RequiresRelease"]) );
			u.XMLSetAttrValue( doc, releaseElem, "BackupDatabase", Convert.ToString(release["BackupDatabase"]) );
			u.XMLSetAttrValue( doc, releaseElem, "Priority", Convert.ToString(release["Priority"]) );
			u.XMLSetAttrValue( doc, releaseElem, "Description", Convert.ToString(release["Description"]) );
			u.XMLSetAttrValue( doc, releaseElem, "InstallOrder", Convert.ToString(release["InstallOrder"]) );

			System.Xml.XmlElement releaseFilesElem = u.XMLAppendChild( doc, releaseElem, "releaseFiles", "" );
			d.RemoveParameters(false);
			d.AddParameter("@ReleaseKey", ReleaseKey, P.INT);
			DataView ReleaseFiles = d.ExecuteDataView( "sptReleaseFilesGetList" );
			// When d.Populated is false the releaseFiles element stays empty and no files are
			// copied.
			if(d.Populated)	{
				System.Xml.XmlElement releaseFileElem;
				byte[] ThisContent;
				foreach(DataRowView ThisRow in ReleaseFiles) {
					releaseFileElem = u.XMLAppendChild( doc, releaseFilesElem, "releaseFile", "");
					u.XMLAppendChild( doc, releaseFileElem, "ReleaseFileKey", u.OverrideNull(ThisRow["ReleaseFileKey"], 0L).ToString() );
					u.XMLAppendChild( doc, releaseFileElem, "ReleaseKey", ReleaseKey.ToString() );
					u.XMLAppendChild( doc, releaseFileElem, "FileName", u.OverrideNull(ThisRow["FileName"]) );
					u.XMLAppendChild( doc, releaseFileElem, "Type", u.OverrideNull(ThisRow["Type"], 0L).ToString() );
					u.XMLAppendChild( doc, releaseFileElem, "InstallOrder", u.OverrideNull(ThisRow["InstallOrder"], 0L).ToString() );
					// GetReleaseFile returns null for an empty, unreadable or out-of-folder file;
					// that row still appears in the manifest but nothing is written to staging for
					// it.
					ThisContent = GetReleaseFile(ReleaseKey, ReleaseID, u.OverrideNull(ThisRow["FileName"]), (int)u.OverrideNull(ThisRow["Type"], 0L));
					if (ThisContent != null)
                    {
						string copyFilePath = u.EndsWith(DownLoadPathTemp, @"\")+ u.OverrideNull(ThisRow["FileName"]);
						System.IO.FileStream File = new System.IO.FileStream( copyFilePath, System.IO.FileMode.CreateNew);
						File.Write(ThisContent, 0, ThisContent.Length);
						File.Close();
					}
				}
			}

			string ThisPath = u.EndsWith(DownLoadPathTemp, @"\") + @"ReleaseData.xml";
			doc.Save(ThisPath);

			// The d4 format pads an integer install order to four digits, so 12 with ReleaseID R5
			// gives the final name 0012_Rel_R5.zip in DownloadReleaseFilePath.
			string InstallOrder = string.Format("{0:d4}", release["InstallOrder"]);
			string ZipFile = u.EndsWith(DownLoadPathTemp, @"\") + ReleaseID + ".zip";

			// The zip is created inside the staging folder, and AppendFiles takes every file
			// there, ReleaseData.xml included, so the manifest must be saved first.
			Zip zip = new Zip();
			Global glob = new Global();
			glob.UnlockBundle("YOUR_CHILKAT_UNLOCK_CODE");
			zip.TempDir = DownLoadPathTemp;
			zip.NewZip(ZipFile);
			// strLastError keeps the last failure text, so an error from WriteZipAndClose replaces
			// one from AppendFiles; any failure ends the call before the copy.
			string strLastError = null;
			if (!zip.AppendFiles(u.EndsWith(DownLoadPathTemp, @"\") + "*.*", true))
            {
				strLastError = zip.LastErrorText;
			}
			// Write and close the zip.
			if (!zip.WriteZipAndClose())
            {
				strLastError = zip.LastErrorText;
			}
			if (strLastError != null)
			{
				appendError(strLastError, "row");
				return setResponse();
			}
            // The copy overwrites an existing download with the same name.
            System.IO.File.Copy(ZipFile, u.EndsWith(DownLoadPath, @"\") + InstallOrder + @"_Rel_" + ReleaseID + ".zip", true);

			return setResponse();
		}

        /// <summary>
        /// Reads a whole release file from ReleaseFilePath, ReleaseID and FileName into memory
        /// after the same two IsPathInside checks as deleteReleaseFile; any exception is caught and
        /// null is returned.
        /// </summary>
        private byte[] GetReleaseFile(long ReleaseKey, string ReleaseID, string FileName, int FileType)
        {
			byte[] ReturnValue = null; // if this is null, no content was found for the given parameters, or a file read error occurred
			try
			{
				Crypt2 FileCrypto;
				string BasePath = u.EndsWith(u.GetAppSetting("ReleaseFilePath"), @"\");
				string FilePath = BasePath + ReleaseID;
				FilePath = u.EndsWith(FilePath, @"\");
				if (!IsPathInside(BasePath, FilePath) || !IsPathInside(FilePath, FilePath + FileName)) return ReturnValue;
				System.IO.FileInfo ThisFile = new System.IO.FileInfo(FilePath + FileName);
				System.IO.FileStream fileStream = ThisFile.OpenRead();
				long fileSize = fileStream.Length;
				// if file size is zero don't try to read and return null
				if (fileSize==0) return ReturnValue;

				byte[] FileContent = new byte[fileSize];
				// The length is cast to int for a single Read call, so the whole file goes into
				// one array.
				fileStream.Read(FileContent, 0, (int)fileSize); 
				fileStream.Close();
				FileCrypto = null;
				ThisFile=null;
				fileStream=null;
				ReturnValue = FileContent;
			}catch(Exception){
			}
			return ReturnValue;
		}

		/// <summary>
		/// Resolves both paths with GetFullPath and compares them ignoring case. The base gets
		/// exactly one trailing separator, so C:\Rel does not match C:\Release\x, and
		/// C:\Rel\..\Other\a resolves to C:\Other\a and is refused. A path equal to the base
		/// itself, with or without a trailing separator, counts as inside. Any exception, such as
		/// from null or invalid characters, returns false.
		/// </summary>
		private static bool IsPathInside(string basePath, string path)
		{
			try
			{
				string baseFull = System.IO.Path.GetFullPath(basePath).TrimEnd('\\', '/') + System.IO.Path.DirectorySeparatorChar;
				string full = System.IO.Path.GetFullPath(path);
				return full.StartsWith(baseFull, StringComparison.OrdinalIgnoreCase)
					|| (full.TrimEnd('\\', '/') + System.IO.Path.DirectorySeparatorChar).Equals(baseFull, StringComparison.OrdinalIgnoreCase);
			}
			catch (Exception)
			{
				return false;
			}
		}

	}
}
