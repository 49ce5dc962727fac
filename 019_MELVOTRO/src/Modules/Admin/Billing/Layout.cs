/*
 * Serves remoting calls from a Flash-based admin screen that maintains billing print layouts.
 * Three groups of calls exist: the older per-company estimate and invoice templates with their
 * logo image files, and a newer layout model made of a header, billing line options, and an
 * estimate report and an invoice report, each with sections and items. Every public method starts
 * with initRequest, which fills the shared parms, data and response state; many then check the
 * adminsetup_billing right, run commands through the shared helper d, and return what was added to
 * data through setResponse. Logo files sit in the folder from u.LogoPath() and are named by type
 * plus template key with no extension, so makeLogo, removeLogo and the copy branches of both
 * template saves depend on that one naming rule. updateData puts its writes in one transaction and
 * rolls back if any helper logged an error.
 */
#region

using System;
using System.Collections;
using System.Data;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Web;
using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;

#endregion

namespace MELVOTRO.Modules.Admin.Billing {
	/// <summary>
	/// Inherits the request plumbing (initRequest, checkAccess, packageSetup, addTable,
	/// appendError, setResponse) and the shared state used here (parms, data, response, d, u, f,
	/// dt, companyKey, userKey) from RemoteObjectHandler. Because d and dt are instance state
	/// shared by every method, a method that calls another helper mid-way must rebuild d's
	/// parameters afterwards, which is why almost every command is preceded by
	/// RemoveParameters(false).
	/// </summary>
	public class Layout : RemoteObjectHandler {



     #region EstimateLayout
     //*-----------------------------------------------
     public ASObject loadEstimateLayouts(ASObject request) {
         //  loads ESTIMATE layouts                  
         //*-----------------------------------------------

          //* initialize 
          if (!initRequest(request, true)) return response;
          // A failed initRequest returns the response it has already prepared. A failed access
          // check returns the access-denied response, so no query below runs without the
          // adminsetup_billing right.
          if (!checkAccess("", 0, "adminsetup_billing", true, false, false, "")) return setResponseAccessDenied();

          //* setup package
          if (!loaded("loaded")) {
               // packageSetup only runs when the request is not marked as already loaded, so the
               // rights listed here are sent once per screen rather than on every call.
               string sParams = "adminsetup_billing,cm_editcontacts";
               string sData = "";
               packageSetup(data, "", sParams, sData, "", "");
          }

          //* setup parameters
          d.RemoveParameters(false);
          // Asks the template list procedure for this company only; companyKey comes from the
          // session state set up by initRequest, not from the request parameters. The rows come
          // back to the client under the name "list".
          d.AddParameter("@CompanyKey", companyKey);
          d.AddParameter("@Active", 0);
          addTable(d.ExecuteDataTable("sptEstimateTemplateGetList"), "list", "");

          //* return request
          return setResponse();

     }

     /// <summary>
     /// Prepares the estimate template edit screen. Apart from the one-time package setup it only
     /// sends the font list under "font"; the template record itself is not loaded here.
     /// </summary>
     public ASObject loadEstimateLayoutEdit(ASObject request) {
          //  loads EDIT estimate 
          //*-----------------------------------------------

          //* initialize 
          if (!initRequest(request, true)) return response;
          if (!checkAccess("", 0, "adminsetup_billing", true, false, false, "")) return setResponseAccessDenied();

          //* setup package
          if (!loaded("loaded")) {
               string sParams = "adminsetup_billing,cm_editcontacts";
               string sData = "";
               packageSetup(data, "", sParams, sData, "", "");
          }

          //* get data
          addTable(f.getFontList(), "font", "");

          //* return request
          return setResponse();

     }

     /// <summary>
     /// Saves an estimate template, or saves a copy of one when copyFlag is 1. The flow is: read
     /// the key and flags, rewrite the name and key for a copy, save every field through
     /// sptEstimateTemplateUpdate, read the saved name back, and for a copy with a custom logo
     /// duplicate the logo file under the new key.
     /// </summary>
     public ASObject updateEstimateData(ASObject request) {
          //  update billing estimate layout                  
          //*-----------------------------------------------

          //* initialize
          if (!initRequest(request, true)) return response;
          if (!checkAccess("", 0, "adminsetup_billing", true, false, false, "")) return setResponseAccessDenied();

          // A missing or blank key becomes 0. With copyFlag set, the key is later forced to 0 as
          // well, so the save procedure gets 0 and the save stores a new record instead of
          // changing the source.
          long lEstimateTemplateKey = u.OverrideBlank(parms["EstimateTemplateKey"], 0);
          string sTemplateName = u.OverrideBlank(parms["TemplateName"], "");
          long lCustomLogo = u.OverrideBlank(parms["CustomLogo"], 0);
          string sLogo = "Estimate";
          // Only the exact value 1 starts the copy path; any other value is a plain save of the
          // key sent.
          long lCopy = u.OverrideBlank(parms["copyFlag"], 0);

          //* setup any copy transaction before saving
          if (lCopy == 1) {
          //* removing existing key in order to save as a new base record
               sTemplateName = "";
               // Loads the source template so its name can be reused for the copy. The parameters
               // are cleared first because this lookup shares d with the large save below.
               d.RemoveParameters(false);
               d.AddParameter("@EstimateTemplateKey", lEstimateTemplateKey);
               ASObject templateRow = getASObjectFromDataRow(d.ExecuteDataRow("sptEstimateTemplateGet"), false);
               sTemplateName = u.OverrideBlank(templateRow["TemplateName"], "EstimateTemplate");
               sTemplateName = "Copy Of " + u.OverrideBlank(templateRow["TemplateName"]);
               // Setting the key to 0 here is what turns the save below into a new record. The
               // original key is still read again from parms later, when the logo file of the
               // source template has to be found.
               lEstimateTemplateKey = 0;
          }


          //* setup parameters
          d.RemoveParameters(false);
          // The parameters must match sptEstimateTemplateUpdate by name. Each value falls back to
          // a default when the client sends nothing or a blank value, so a client that leaves an
          // option out still saves a full row.
          d.AddParameter("@EstimateTemplateKey", lEstimateTemplateKey);
          d.AddParameter("@CompanyKey", companyKey);
          d.AddParameter("@TemplateName", sTemplateName);
          d.AddParameter("@EstDisplayMode", u.DBValue(u.OverrideBlank(parms["EstDisplayMode"], 0)));
          d.AddParameter("@EstShowQuantity", u.DBValue(u.OverrideBlank(parms["EstShowQuantity"], 0)));
          d.AddParameter("@EstShowRate", u.DBValue(u.OverrideBlank(parms["EstShowRate"], 0)));
          d.AddParameter("@EstShowExpQuantity", u.DBValue(u.OverrideBlank(parms["EstShowExpQuantity"], 0)));
          d.AddParameter("@EstShowExpRate", u.DBValue(u.OverrideBlank(parms["EstShowExpRate"], 0)));
          d.AddParameter("@EstShowSubTasks", u.DBValue(u.OverrideBlank(parms["EstShowSubTasks"], 0)));
          d.AddParameter("@EstShowZeroAmounts", u.DBValue(u.OverrideBlank(parms["EstShowZeroAmounts"], 0)));
          // Unlike the other display switches around it, EstShowZeroTaxes defaults to 1, so when
          // the client leaves it out zero taxes are shown.
          d.AddParameter("@EstShowZeroTaxes", u.DBValue(u.OverrideBlank(parms["EstShowZeroTaxes"], 1)));
          d.AddParameter("@EstShowDetail", u.DBValue(u.OverrideBlank(parms["EstShowDetail"], 0)));
          d.AddParameter("@EstShowQuantityText", u.DBValue(u.OverrideBlank(parms["EstShowQuantityText"], 0)));
          d.AddParameter("@EstBreakoutExpenses", u.DBValue(u.OverrideBlank(parms["EstBreakoutExpenses"], 0)));
          d.AddParameter("@FooterText", u.DBValue(u.OverrideBlank(parms["FooterText"])));
          d.AddParameter("@ContingencyText", u.DBValue(u.OverrideBlank(parms["ContingencyText"])));
          d.AddParameter("@ShowProjectDescription", u.DBValue(u.OverrideBlank(parms["ShowProjectDescription"], 0)));
          d.AddParameter("@GroupByBillingItem", u.DBValue(u.OverrideBlank(parms["GroupByBillingItem"], 0)));
          d.AddParameter("@ShowAmountOnSummary", u.DBValue(u.OverrideBlank(parms["ShowAmountOnSummary"], 0)));
          d.AddParameter("@RepeatHeader", u.DBValue(u.OverrideBlank(parms["RepeatHeader"], 0)));
          d.AddParameter("@ShowApproverName", u.DBValue(u.OverrideBlank(parms["ShowApproverName"], 0)));
          d.AddParameter("@LabelUserDefined1", u.DBValue(u.OverrideBlank(parms["LabelUserDefined1"])));
          d.AddParameter("@LabelUserDefined2", u.DBValue(u.OverrideBlank(parms["LabelUserDefined2"])));
          d.AddParameter("@LabelUserDefined3", u.DBValue(u.OverrideBlank(parms["LabelUserDefined3"])));
          d.AddParameter("@LabelUserDefined4", u.DBValue(u.OverrideBlank(parms["LabelUserDefined4"])));
          d.AddParameter("@LabelUserDefined5", u.DBValue(u.OverrideBlank(parms["LabelUserDefined5"])));
          d.AddParameter("@LabelUserDefined6", u.DBValue(u.OverrideBlank(parms["LabelUserDefined6"])));
          d.AddParameter("@LabelUserDefined7", u.DBValue(u.OverrideBlank(parms["LabelUserDefined7"])));
          d.AddParameter("@LabelUserDefined8", u.DBValue(u.OverrideBlank(parms["LabelUserDefined8"])));
          d.AddParameter("@LabelUserDefined9", u.DBValue(u.OverrideBlank(parms["LabelUserDefined9"])));
          d.AddParameter("@LabelUserDefined10", u.DBValue(u.OverrideBlank(parms["LabelUserDefined10"])));
          d.AddParameter("@HideCompanyName", u.OverrideBlank(parms["HideCompanyName"], 0));
          d.AddParameter("@HideClientName", u.OverrideBlank(parms["HideClientName"], 0));
          // ShowEstimateNumber is another switch whose default is 1 rather than 0, so the estimate
          // number is shown when the value is missing.
          d.AddParameter("@ShowEstimateNumber", u.OverrideBlank(parms["ShowEstimateNumber"], 1));
          d.AddParameter("@EstShowProduct", u.DBValue(u.OverrideBlank(parms["EstShowProduct"], 0)));
          d.AddParameter("@EstShowDivision", u.DBValue(u.OverrideBlank(parms["EstShowDivision"], 0)));
          d.AddParameter("@KeepFooterTogether", u.DBValue(u.OverrideBlank(parms["KeepFooterTogether"], 0)));
          d.AddParameter("@ShowLaborExpenseSubtotals", u.OverrideBlank(parms["ShowLaborExpenseSubtotals"], 0));
          d.AddParameter("@HidePageNumbers", u.OverrideBlank(parms["HidePageNumbers"], 0));
          d.AddParameter("@CompareToOriginal", u.OverrideBlank(parms["CompareToOriginal"], 0));
          d.AddParameter("@HideEstimateApprovalLine", u.OverrideBlank(parms["HideEstimateApprovalLine"], 0));
          d.AddParameter("@ShowClientProjectNumber", u.OverrideBlank(parms["ShowClientProjectNumber"], 0));
          // Position and size values use the double overload of OverrideBlank with two extra
          // arguments, and a missing value becomes 0.
          d.AddParameter("@LogoTop", u.OverrideBlank(parms["LogoTop"], (double)0, "", 2));
          d.AddParameter("@LogoLeft", u.OverrideBlank(parms["LogoLeft"], (double)0, "", 2));
          d.AddParameter("@LogoHeight", u.OverrideBlank(parms["LogoHeight"], (double)0, "", 2));
          d.AddParameter("@LogoWidth", u.OverrideBlank(parms["LogoWidth"], (double)0, "", 2));
          d.AddParameter("@CompanyAddressTop", u.OverrideBlank(parms["CompanyAddressTop"], (double)0, "", 2));
          d.AddParameter("@CompanyAddressLeft", u.OverrideBlank(parms["CompanyAddressLeft"], (double)0, "", 2));
          d.AddParameter("@CompanyAddressWidth", u.OverrideBlank(parms["CompanyAddressWidth"], (double)0, "", 2));
          d.AddParameter("@ClientAddressTop", u.OverrideBlank(parms["ClientAddressTop"], (double)0, "", 2));
          d.AddParameter("@ClientAddressLeft", u.OverrideBlank(parms["ClientAddressLeft"], (double)0, "", 2));
          d.AddParameter("@ClientAddressWidth", u.OverrideBlank(parms["ClientAddressWidth"], (double)0, "", 2));
          d.AddParameter("@LabelTop", u.OverrideBlank(parms["LabelTop"], (double)0, "", 2));
          d.AddParameter("@LabelLeft", u.OverrideBlank(parms["LabelLeft"], (double)0, "", 2));
          d.AddParameter("@LabelWidth", u.OverrideBlank(parms["LabelWidth"], (double)0, "", 2));
          d.AddParameter("@LabelSize", u.OverrideBlank(parms["LabelSize"], 0));
          d.AddParameter("@LabelFontName", u.OverrideBlank(parms["LabelFontName"]));
           d.AddParameter("@LabelText", u.OverrideBlank(parms["LabelText"]));
           d.AddParameter("@SSubjectFont", u.OverrideBlank(parms["SSubjectFont"], "Arial"));
          d.AddParameter("@SSubjectSize", u.OverrideBlank(parms["SSubjectSize"], 8));
          d.AddParameter("@SSubjectBold", u.OverrideBlank(parms["SSubjectBold"], 0));
          d.AddParameter("@SSubjectItalic", u.OverrideBlank(parms["SSubjectItalic"], 0));
          d.AddParameter("@SDescFont", u.OverrideBlank(parms["SDescFont"], "Arial"));
          d.AddParameter("@SDescSize", u.OverrideBlank(parms["SDescSize"], 8));
          d.AddParameter("@SDescBold", u.OverrideBlank(parms["SDescBold"], 0));
          d.AddParameter("@SDescItalic", u.OverrideBlank(parms["SDescItalic"], 0));
          d.AddParameter("@TSubjectFont", u.OverrideBlank(parms["TSubjectFont"], "Arial"));
          d.AddParameter("@TSubjectSize", u.OverrideBlank(parms["TSubjectSize"], 8));
          d.AddParameter("@TSubjectBold", u.OverrideBlank(parms["TSubjectBold"], 0));
          d.AddParameter("@TSubjectItalic", u.OverrideBlank(parms["TSubjectItalic"], 0));
          d.AddParameter("@TDescFont", u.OverrideBlank(parms["TDescFont"], "Arial"));
          d.AddParameter("@TDescSize", u.OverrideBlank(parms["TDescSize"], 8));
          d.AddParameter("@TDescBold", u.OverrideBlank(parms["TDescBold"], 0));
          d.AddParameter("@TDescItalic", u.OverrideBlank(parms["TDescItalic"], 0));
          d.AddParameter("@DHeaderFont", u.OverrideBlank(parms["DHeaderFont"], "Arial"));
          d.AddParameter("@DHeaderSize", u.OverrideBlank(parms["DHeaderSize"], 8));
          d.AddParameter("@DHeaderBold", u.OverrideBlank(parms["DHeaderBold"], 0));
          d.AddParameter("@DHeaderItalic", u.OverrideBlank(parms["DHeaderItalic"], 0));
          d.AddParameter("@DHeaderBorderStyle", u.OverrideBlank(parms["DHeaderBorderStyle"], 0));
          d.AddParameter("@DDetailFont", u.OverrideBlank(parms["DDetailFont"], "Arial"));
          d.AddParameter("@DDetailSize", u.OverrideBlank(parms["DDetailSize"], 8));
          d.AddParameter("@DDetailBold", u.OverrideBlank(parms["DDetailBold"], 0));
          d.AddParameter("@DDetailItalic", u.OverrideBlank(parms["DDetailItalic"], 0));
          d.AddParameter("@AddressFont", u.OverrideBlank(parms["AddressFont"], "Arial"));
          d.AddParameter("@AddressSize", u.OverrideBlank(parms["AddressSize"], 8));
          d.AddParameter("@AddressBold", u.OverrideBlank(parms["AddressBold"], 0));
          d.AddParameter("@AddressItalic", u.OverrideBlank(parms["AddressItalic"], 0));
          d.AddParameter("@HeaderFont", u.OverrideBlank(parms["HeaderFont"], "Arial"));
          d.AddParameter("@HeaderSize", u.OverrideBlank(parms["HeaderSize"], 8));
          d.AddParameter("@HeaderBold", u.OverrideBlank(parms["HeaderBold"], 0));
          d.AddParameter("@HeaderItalic", u.OverrideBlank(parms["HeaderItalic"], 0));
          d.AddParameter("@FooterFont", u.OverrideBlank(parms["FooterFont"], "Arial"));
          d.AddParameter("@FooterSize", u.OverrideBlank(parms["FooterSize"], 8));
          d.AddParameter("@FooterBold", u.OverrideBlank(parms["FooterBold"], 0));
          d.AddParameter("@FooterItalic", u.OverrideBlank(parms["FooterItalic"], 0));
          d.AddParameter("@AddPhoneFaxToAddress", u.OverrideBlank(parms["AddPhoneFaxToAddress"], 0));
          d.AddParameter("@AddressKey", u.OverrideBlank(parms["AddressKey"], 0));
          // Active is the one value passed as it arrives, with no blank default, so the procedure
          // gets whatever the client sent, including null.
          d.AddParameter("@Active", parms["Active"]);
     
          //* save
          d.ExecNonQuery("sptEstimateTemplateUpdate");
          // The code takes d.ReturnValue as the key of the saved row. After a copy this is the new
          // key, and the client reads it back as EstimateTemplateKey to switch to the new record.
          long lastKey = d.ReturnValue;
          data.Add("EstimateTemplateKey", lastKey);          

          //* get name for new template and return or load to edit if copy
          d.RemoveParameters(false);                                                                                 
          // Reads the stored name back so the client shows what was saved, for example "Copy Of
          // Standard" after copying a template named Standard.
          d.AddParameter("newKey", SqlDbType.Int, lastKey);
          string strSQL = "Select TemplateName from tEstimateTemplate (NOLOCK) where EstimateTemplateKey = @newKey";
          DataRow dr = d.ExecuteDataRow(CommandType.Text, strSQL);
          // The name is only added when the query returned a row; if the key matched nothing, the
          // response simply has no EstimateTemplateName entry.
          if (d.Populated) {
               data.Add("EstimateTemplateName", dr["TemplateName"]);
          }

          //* custom logo file copy.
          if (lCopy == 1 && lCustomLogo == 1) { //lCopy must already pass sending a 1.  This is an extra safe check
               // Logo files follow the pattern "Estimate" plus key with no extension, in the
               // folder from u.LogoPath(). For a copy of template 12 saved as 57, Estimate12 is
               // looked up and copied to Estimate57.
               string sLocation = u.LogoPath();
               //* obtain existing filename like EstimateKey.ext 
               string sOrigFile = sLogo + u.OverrideBlank(parms["EstimateTemplateKey"], 0).ToString();
               // The new name uses lastKey, the key returned by the save, because
               // lEstimateTemplateKey was already set to 0 for the copy.
               string sNewFile = sLogo + lastKey.ToString();
               string sTestExist = u.EndsWith(sLocation, "\\") + sOrigFile;
               // When the source template has no logo file, nothing is copied and the new
               // template's CustomLogo column is left as the save procedure set it. File.Copy
               // without an overwrite flag throws if a file with the new name already exists.
               if (File.Exists(sTestExist)) {
                    //* make a copy of the logo file to match new estimatetemlatekey.ext
                    File.Copy(u.EndsWith(sLocation, "\\") + sOrigFile, u.EndsWith(sLocation, "\\") + sNewFile);
                    // After a copy succeeds, the new template is flagged as having a custom logo,
                    // so its rendering looks for the file just made.
                    d.RemoveParameters(false);
                    d.AddParameter("newKey", SqlDbType.Int, lastKey.ToString());
                    d.ExecNonQuery(CommandType.Text, "UPDATE tEstimateTemplate SET CustomLogo = 1 WHERE EstimateTemplateKey = @newKey", true);
               }
          }

          //* return
          return setResponse();

     }

     /// <summary>
     /// Deletes one estimate template by key; a missing key becomes 0. The procedure's result is
     /// not checked and any logo file named after the template stays on disk.
     /// </summary>
     public ASObject deleteEstimateData(ASObject request) {
          //  delete estimate layout 
          //*-----------------------------------------------

          //* initialize
          if (!initRequest(request, true)) return response;
          if (!checkAccess("", 0, "adminsetup_billing", true, false, false, "")) return setResponseAccessDenied();

          //* setup parameters
          d.RemoveParameters(false);                                                                       
          d.AddParameter("@EstimateTemplateKey", u.OverrideBlank(parms["EstimateTemplateKey"], 0));

          //* exec
          d.ExecNonQuery("sptEstimateTemplateDelete");

          //* return
          return setResponse();
     }

     /// <summary>
     /// Turns an uploaded image into a template logo. The image is read from a subfolder of
     /// report_files, redrawn onto a new bitmap, and saved into the logo folder as type plus key.
     /// The flag on the matching template is then set, and the logo's size in inches goes back to
     /// the client. Error codes returned: -5 when a path check, the file check or the key check
     /// fails, -4 for an unsupported extension, -2 for any exception.
     /// </summary>
     public ASObject makeLogo(ASObject request) {
          //  Saves an image used as a layout logo
          //*-----------------------------------------------

          //* initialize
          if (!initRequest(request, true)) return response;

          // path and fileName locate the upload under report_files; type and key name the logo
          // file, for example type "Invoice" with key 8 gives Invoice8.
          string sPath = Convert.ToString(parms["path"]);
          string sName = Convert.ToString(parms["fileName"]);
          string imagePath = HttpContext.Current.Server.MapPath("../report_files");
          string logoPath = u.LogoPath();
          string sType = u.OverrideBlank(parms["type"]);
          long lKey = u.OverrideBlank(parms["key"], 0);
          
          // The InstallLocation app setting switches the upload folder to a fixed local folder
          // when it reads "development", compared without regard to case. All other values keep
          // the path mapped from the web request.
          if (u.GetAppSetting("InstallLocation").ToLower() == "development") {
               imagePath = "C:\\Evrebex\\web\\WJAPP\\report_files";
          }

          try {

               // Both built paths go through IsWithinFolder, so a path or type value containing
               // parent-folder parts cannot resolve outside the upload folder or the logo folder.
               // The source file must exist and the key must be positive; if any check fails,
               // nothing is written.
               if (IsWithinFolder(u.EndsWith(imagePath, "\\"), u.EndsWith(imagePath, "\\") + sPath + "\\" + sName)
                    && IsWithinFolder(u.EndsWith(logoPath, "\\"), u.EndsWith(logoPath, "\\") + sType + lKey.ToString())
                    && File.Exists(u.EndsWith(imagePath, "\\") + sPath + "\\" + sName) && lKey > 0) {
                    // Loading a Bitmap keeps the source file open until it is disposed.
                    Bitmap m_bitmap = new Bitmap((u.EndsWith(imagePath, "\\") + sPath + "\\" + sName));
                    // imageHeight holds the source width and imageWidth the source height, and
                    // they are passed in that order, so the blank bitmap gets the same pixel size
                    // as the source.
                    int imageHeight = m_bitmap.Width;
                    int imageWidth = m_bitmap.Height;
                    Bitmap m_bitmapEdit = new Bitmap(imageHeight, imageWidth);
                    Graphics g = Graphics.FromImage(m_bitmapEdit);
                    //* define image format
                    FileInfo fi = new FileInfo(sName);
                    string strExtension = fi.Extension;
                    ImageFormat imgFormat = null;
                    // Pixels divided by dots per inch gives inches, rounded to three places. At 96
                    // DPI, a 300 by 150 pixel image gives a width of 3.125 and a height of 1.563.
                    // The resolution read is the new bitmap's, not the uploaded file's.
                    float width = (float)Math.Round(imageHeight / m_bitmapEdit.HorizontalResolution, 3);
                    float height = (float)Math.Round(imageWidth / m_bitmapEdit.VerticalResolution, 3);
                    // From here on, sName is the target name in the logo folder rather than the
                    // uploaded file's name; the extension was already taken from the original name
                    // above.
                    sName = sType + lKey.ToString();
                    // The original extension, compared in lower case, picks the save format, so
                    // the stored file keeps its source format even though its name has no
                    // extension.
                    switch (strExtension.ToLower()) {
                         case ".jpg":
                         case ".jpeg":
                              imgFormat = ImageFormat.Jpeg;
                              break;
                         case ".bmp":
                              imgFormat = ImageFormat.Bmp;
                              break;
                         case ".gif":
                              imgFormat = ImageFormat.Gif;
                              break;
                         case ".tif":
                         case ".tiff":
                              imgFormat = ImageFormat.Tiff;
                              break;
                         case ".png":
                              imgFormat = ImageFormat.Png;
                              break;
                         default:
                              // Any other extension ends the call with error -4 before anything is
                              // written to the logo folder.
                              appendError("-4", "row");
                              return setResponse();
                    }

                    //* remove existing logo file
                    if (File.Exists(u.EndsWith(logoPath, "\\") + sName)) {
                         // The old logo is removed first so the save below can write under the
                         // same name.
                         File.Delete(u.EndsWith(logoPath, "\\") + sName);
                         File.Delete(u.EndsWith(logoPath, "\\") + sName);
                    }

                    //* do some processing on the logo
                    g.DrawImage(m_bitmap, 0, 0, m_bitmapEdit.Width + 1, m_bitmapEdit.Height + 1);
                    // Saves under type plus key, the same name removeLogo deletes and the template
                    // copy branches look for.
                    m_bitmapEdit.Save(u.EndsWith(logoPath, "\\") + sName, imgFormat);
                    m_bitmap.Dispose();
                    m_bitmapEdit.Dispose();
                    m_bitmapEdit.Dispose();
          
                    //* return response with calculations
                    data.Add("width", width);
                    // The client receives the size in inches computed above so it can size the
                    // logo on the layout.
                    data.Add("height", height);
                    d.RemoveParameters(false);
                    d.AddParameter("key", SqlDbType.Int, lKey.ToString());
                    string sQuery = "";
                    // Only the types Invoice and Estimate choose a table; the case must match
                    // exactly, and the flag is set on the template whose key named the file.
                    if (sType == "Invoice") {
                         sQuery = "UPDATE tInvoiceTemplate SET CustomLogo = 1 WHERE InvoiceTemplateKey = @key";     
                    }
                    if (sType == "Estimate") {
                         sQuery = "UPDATE tEstimateTemplate SET CustomLogo = 1 WHERE EstimateTemplateKey = @key";
                    }
                    d.ExecNonQuery(CommandType.Text, sQuery, true);
               } else {
                    // Reached when a path resolves outside its folder, the uploaded file is
                    // missing, or the key is 0 or negative.
                    appendError("-5", "row");
               }
          } catch (Exception ex) {
               // Any exception while loading, drawing or saving is reported as error -2 only; the
               // exception text is not passed on.
               appendError("-2", "row");
          }

          //* return request
          return setResponse();

     }

     /// <summary>
     /// Deletes a template logo file and clears the CustomLogo flag on the matching invoice or
     /// estimate template. The flag is cleared even if no file existed; error -5 is reported if
     /// anything throws.
     /// </summary>
     public ASObject removeLogo(ASObject request) {
          //  Removes Logo file from image directory
          //*-----------------------------------------------

          //* initialize
          if (!initRequest(request, true)) return response;
          string sPath = u.LogoPath();
          long lKey = u.OverrideBlank(parms["key"], 0);
          string sType = u.OverrideBlank(parms["type"]);
          DirectoryInfo di = new DirectoryInfo(sPath);
          // Builds the same name makeLogo writes, type plus key with no extension, for example
          // Estimate57.
          string sFile = sType + lKey.ToString();
          try {

               //* delete the file
               if (IsWithinFolder(u.EndsWith(sPath, "\\"), u.EndsWith(sPath, "\\") + sFile) && File.Exists(u.EndsWith(sPath, "\\") + sFile)) {
                    // The file is only deleted when the path stays inside the logo folder and the
                    // file exists, so a missing file is not an error.
                    File.Delete(u.EndsWith(sPath, "\\") + sFile);
               }


               //* remove flag from invoice or estimate templates
               d.RemoveParameters(false);
               // The key goes in as a typed integer parameter; only the table and key column come
               // from the fixed query text chosen below.
               d.AddParameter("key", SqlDbType.Int, lKey.ToString());
               string sQuery = "";
               if (sType == "Invoice") {
                    sQuery = "UPDATE tInvoiceTemplate SET CustomLogo = 0 WHERE InvoiceTemplateKey = @key";     
               }
               if (sType == "Estimate") {
                    sQuery = "UPDATE tEstimateTemplate SET CustomLogo = 0 WHERE EstimateTemplateKey = @key";
               }
               // For Invoice or Estimate this sets CustomLogo to 0 on the row with the given key.
               d.ExecNonQuery(CommandType.Text, sQuery, true);

          } catch (Exception ex) {
               // Any failure in the delete or the update is reported as -5.
               appendError("-5", "row");
          }

          //* return request
          return setResponse();

     }

     /// <summary>
     /// Returns true only when filePath, once fully resolved, starts with the folder. For example,
     /// with folder C:\logos\, the file C:\logos\..\web.config resolves to C:\web.config and fails
     /// the check.
     /// </summary>
     private bool IsWithinFolder(string folderPrefix, string filePath) {
          // An empty prefix means the process's current folder; otherwise the prefix is resolved
          // the same way as the file path, so relative parts on either side are compared in
          // resolved form.
          string root = folderPrefix.Length == 0 ? Directory.GetCurrentDirectory() : Path.GetFullPath(folderPrefix);
          string separator = Path.DirectorySeparatorChar.ToString();
          // The trailing separator stops a sibling folder from matching: without it,
          // C:\logos2\a.png would start with C:\logos.
          if (!root.EndsWith(separator)) root += separator;
          string full = Path.GetFullPath(filePath);
          // The comparison ignores case, matching how Windows treats file paths.
          return full.StartsWith(root, StringComparison.OrdinalIgnoreCase);
     }

     #endregion

     #region InvoiceLayout
     //*-----------------------------------------------
     public ASObject loadInvoiceLayouts(ASObject request) {
          //  loads Invoice layouts                  
          //*-----------------------------------------------

          //* initialize 
          if (!initRequest(request, true)) return response;
          // Invoice template list, built the same way as the estimate list: this company only,
          // under "list".
          if (!checkAccess("", 0, "adminsetup_billing", true, false, false, "")) return setResponseAccessDenied();

          //* setup package
          if (!loaded("loaded")) {
               string sParams = "adminsetup_billing, cm_editcontacts";
               string sData = "";
               packageSetup(data, "", sParams, sData, "", "");
          }

          //* setup parameters
          d.RemoveParameters(false);
          d.AddParameter("@CompanyKey", companyKey);
          d.AddParameter("@Active", 0);
          addTable(d.ExecuteDataTable("sptInvoiceTemplateGetList"), "list", "");
          //* return request
          return setResponse();

     }

     /// <summary>
     /// Prepares the invoice template edit screen. It sends two lists of labelled date fields,
     /// built from the user's label settings, plus the font list. Each list holds at most six
     /// entries, and only labels with text are included.
     /// </summary>
     public ASObject loadInvoiceLayoutEdit(ASObject request) {
          //  loads Invoice 
          //*-----------------------------------------------

          //* initialize 
          if (!initRequest(request, true)) return response;
          if (!checkAccess("", 0, "adminsetup_billing", true, false, false, "")) return setResponseAccessDenied();

          //* setup package
          if (!loaded("loaded")) {
               string sParams = "adminsetup_billing,cm_editcontacts";
               string sData = "";
               packageSetup(data, "", sParams, sData, "", "");
          }
          //* load source fields
          ArrayList sourcefields = new ArrayList();
          // A separate DBSession loaded for the current user supplies the labels through LangS;
          // each label text decides whether a date slot is offered.
          GALTEVIO.Framework.DBSession UserData = new GALTEVIO.Framework.DBSession();
          UserData.Load("user", userKey, false);
          // A slot appears only when its label is not empty. For example, if only MediaBroadcast2
          // has text, mediaBODates holds one entry with k UserDate2.
          if (UserData.LangS("MediaBroadcast1").Length > 0) {
               ASObject sourceField = new ASObject();
               // k is the field name the client stores and l is the label it shows. Broadcast and
               // print entries use the same UserDate1 to UserDate6 names, so their meaning depends
               // on which list they come from.
               sourceField["k"] = "UserDate1";
               sourceField["l"] = UserData.LangS("MediaBroadcast1");
               sourcefields.Add(sourceField);
          }
          if (UserData.LangS("MediaBroadcast2").Length > 0) {
               ASObject sourceField = new ASObject();
               sourceField["k"] = "UserDate2";
               sourceField["l"] = UserData.LangS("MediaBroadcast2");
               sourcefields.Add(sourceField);
          }
          if (UserData.LangS("MediaBroadcast3").Length > 0) {
               ASObject sourceField = new ASObject();
               sourceField["k"] = "UserDate3";
               sourceField["l"] = UserData.LangS("MediaBroadcast3");
               sourcefields.Add(sourceField);
          }
          if (UserData.LangS("MediaBroadcast4").Length > 0) {
               ASObject sourceField = new ASObject();
               sourceField["k"] = "UserDate4";
               sourceField["l"] = UserData.LangS("MediaBroadcast4");
               sourcefields.Add(sourceField);
          }
          if (UserData.LangS("MediaBroadcast5").Length > 0) {
               ASObject sourceField = new ASObject();
               sourceField["k"] = "UserDate5";
               sourceField["l"] = UserData.LangS("MediaBroadcast5");
               sourcefields.Add(sourceField);
          }
          if (UserData.LangS("MediaBroadcast6").Length > 0) {
               ASObject sourceField = new ASObject();
               sourceField["k"] = "UserDate6";
               sourceField["l"] = UserData.LangS("MediaBroadcast6");
               sourcefields.Add(sourceField);
          }
          // ToArray copies the entries into a new array before Clear, so emptying the list for the
          // print entries does not empty mediaBODates.
          data.Add("mediaBODates", sourcefields.ToArray());
          sourcefields.Clear();
          if (UserData.LangS("MediaPrint1").Length > 0) {
               ASObject sourceField = new ASObject();
               sourceField["k"] = "UserDate1";
               sourceField["l"] = UserData.LangS("MediaPrint1");
               sourcefields.Add(sourceField);
          }
          if (UserData.LangS("MediaPrint2").Length > 0) {
               ASObject sourceField = new ASObject();
               sourceField["k"] = "UserDate2";
               sourceField["l"] = UserData.LangS("MediaPrint2");
               sourcefields.Add(sourceField);
          }
          if (UserData.LangS("MediaPrint3").Length > 0) {
               ASObject sourceField = new ASObject();
               sourceField["k"] = "UserDate3";
               sourceField["l"] = UserData.LangS("MediaPrint3");
               sourcefields.Add(sourceField);
          }
          if (UserData.LangS("MediaPrint4").Length > 0) {
               ASObject sourceField = new ASObject();
               sourceField["k"] = "UserDate4";
               sourceField["l"] = UserData.LangS("MediaPrint4");
               sourcefields.Add(sourceField);
          }
          if (UserData.LangS("MediaPrint5").Length > 0) {
               ASObject sourceField = new ASObject();
               sourceField["k"] = "UserDate5";
               sourceField["l"] = UserData.LangS("MediaPrint5");
               sourcefields.Add(sourceField);
          }
          if (UserData.LangS("MediaPrint6").Length > 0) {
               ASObject sourceField = new ASObject();
               sourceField["k"] = "UserDate6";
               sourceField["l"] = UserData.LangS("MediaPrint6");
               sourcefields.Add(sourceField);
          }
          // Print entries go to mediaIODates with the same slot numbering as the broadcast
          // entries.
          data.Add("mediaIODates", sourcefields.ToArray());
          addTable(f.getFontList(), "font", "");

          //* return request
          return setResponse();

     }

     /// <summary>
     /// Saves an invoice template or a copy of one. The flow and the copyFlag rules are the same as
     /// in updateEstimateData, with invoice procedures, the tInvoiceTemplate table and logo files
     /// named Invoice plus key.
     /// </summary>
     public ASObject updateInvoiceData(ASObject request) {
          //  update Invoice layout                  
          //*-----------------------------------------------

          //* initialize
          if (!initRequest(request, true)) return response;
          if (!checkAccess("", 0, "adminsetup_billing",true,false,false,"")) return setResponseAccessDenied();
          
          // A blank key becomes 0; for a copy, the original key is still read again from parms
          // when the source logo is looked up.
          long lInvoiceTemplateKey = u.OverrideBlank(parms["InvoiceTemplateKey"], 0);
          string sTemplateName = u.OverrideBlank(parms["TemplateName"], "");
          long lCustomLogo = u.OverrideBlank(parms["CustomLogo"], 0);
          string sLogo = "Invoice";
          // Only 1 starts the copy path, which gives the copy the source name prefixed with "Copy
          // Of " and saves it under key 0.
          long lCopy = u.OverrideBlank(parms["copyFlag"], 0);

          //* setup any copy transaction before saving
          if (lCopy == 1) {
          //* removing existing key in order to save as a new base record
               sTemplateName = "";
               // The source template is loaded before any save parameters are added, because both
               // use d's one parameter list.
               d.RemoveParameters(false);
               d.AddParameter("@InvoiceTemplateKey", lInvoiceTemplateKey);
               ASObject templateRow = getASObjectFromDataRow(d.ExecuteDataRow("sptInvoiceTemplateGet"), false);
               sTemplateName = u.OverrideBlank(templateRow["TemplateName"], "InvTemplate");
               sTemplateName = "Copy Of " + u.OverrideBlank(templateRow["TemplateName"]);
               lInvoiceTemplateKey = 0;
          }

          //* setup parameters
          d.RemoveParameters(false);
          d.AddParameter("@InvoiceTemplateKey", lInvoiceTemplateKey);
          d.AddParameter("@CompanyKey", companyKey);
          d.AddParameter("@TemplateName", sTemplateName);
          d.AddParameter("@ShowAmountsAtSummary", u.OverrideBlank(parms["ShowAmountsAtSummary"], 0));
          d.AddParameter("@ShowDetailLines", u.OverrideBlank(parms["ShowDetailLines"], 0));
          d.AddParameter("@ShowTime", u.OverrideBlank(parms["ShowTime"], 0));
          // TimeSummaryLevel defaults to 1, not 0, when the client does not send it.
          d.AddParameter("@TimeSummaryLevel", u.OverrideBlank(parms["TimeSummaryLevel"], 1));
          d.AddParameter("@ShowComments", u.OverrideBlank(parms["ShowComments"], 0));
          d.AddParameter("@ShowExpenses", u.OverrideBlank(parms["ShowExpenses"], 0));
          d.AddParameter("@ShowProjectCustFields", u.OverrideBlank(parms["ShowProjectCustFields"],0));
          d.AddParameter("@ShowProjectNumber", u.OverrideBlank(parms["ShowProjectNumber"], 0));
          d.AddParameter("@ShowClientProjectNumber", u.OverrideBlank(parms["ShowClientProjectNumber"], 0));
          d.AddParameter("@ShowProjectDescription", u.OverrideBlank(parms["ShowProjectDescription"], 0));
          d.AddParameter("@QtyDescription", u.OverrideBlank(parms["QtyDescription"], 0));
          d.AddParameter("@ClientProjectNumberLabel", u.DBValue(u.OverrideBlank(parms["ClientProjectNumberLabel"], "")));
          d.AddParameter("@LabelUserDefined1", u.DBValue(u.OverrideBlank(parms["LabelUserDefined1"], "")));
          d.AddParameter("@LabelUserDefined2", u.DBValue(u.OverrideBlank(parms["LabelUserDefined2"], "")));
          d.AddParameter("@LabelUserDefined3", u.DBValue(u.OverrideBlank(parms["LabelUserDefined3"], "")));
          d.AddParameter("@LabelUserDefined4", u.DBValue(u.OverrideBlank(parms["LabelUserDefined4"], "")));
          d.AddParameter("@LabelUserDefined5", u.DBValue(u.OverrideBlank(parms["LabelUserDefined5"], "")));
          d.AddParameter("@LabelUserDefined6", u.DBValue(u.OverrideBlank(parms["LabelUserDefined6"], "")));
          d.AddParameter("@LabelUserDefined7", u.DBValue(u.OverrideBlank(parms["LabelUserDefined7"], "")));
          d.AddParameter("@LabelUserDefined8", u.DBValue(u.OverrideBlank(parms["LabelUserDefined8"], "")));
          d.AddParameter("@LabelUserDefined9", u.DBValue(u.OverrideBlank(parms["LabelUserDefined9"], "")));
          d.AddParameter("@LabelUserDefined10", u.DBValue(u.OverrideBlank(parms["LabelUserDefined10"], "")));
          d.AddParameter("@FooterMessage", u.DBValue(u.OverrideBlank(parms["FooterMessage"], "")));
          d.AddParameter("@ShowAE", u.OverrideBlank(parms["ShowAE"], 0));
          d.AddParameter("@ShowPM", u.OverrideBlank(parms["ShowPM"], 0));
          d.AddParameter("@ShowClientUserDefined", u.OverrideBlank(parms["ShowClientUserDefined"], 0));
          d.AddParameter("@RepeatHeader", u.OverrideBlank(parms["RepeatHeader"], 0));
          d.AddParameter("@HidePageNumbers", u.OverrideBlank(parms["HidePageNumbers"], 0));
          d.AddParameter("@HideZeroReceipts", u.OverrideBlank(parms["HideZeroReceipts"], 0)); 
          d.AddParameter("@ShowLaborHrs", u.OverrideBlank(parms["ShowLaborHrs"], 0));
          d.AddParameter("@ShowLaborRate", u.OverrideBlank(parms["ShowLaborRate"], 0));
          d.AddParameter("@ShowTitle", u.OverrideBlank(parms["ShowTitle"], 0));
          d.AddParameter("@GroupLaborDetailBy", u.OverrideBlank(parms["GroupLaborDetailBy"], 0));
          d.AddParameter("@ShowExpDate", u.OverrideBlank(parms["ShowExpDate"], 0));
          d.AddParameter("@ShowExpDescription", u.OverrideBlank(parms["ShowExpDescription"], 0));
          d.AddParameter("@ShowExpComments", u.OverrideBlank(parms["ShowExpComments"], 0));
          d.AddParameter("@ShowExpItemDesc", u.OverrideBlank(parms["ShowExpItemDesc"], 0));
          d.AddParameter("@ShowExpQty", u.OverrideBlank(parms["ShowExpQty"], 0));
          d.AddParameter("@ShowExpRate", u.OverrideBlank(parms["ShowExpRate"], 0));
          d.AddParameter("@ShowExpNet", u.OverrideBlank(parms["ShowExpNet"], 0));
          d.AddParameter("@ShowExpMarkup", u.OverrideBlank(parms["ShowExpMarkup"], 0));
          d.AddParameter("@ShowExpGross", u.OverrideBlank(parms["ShowExpGross"], 0));
          d.AddParameter("@SortExpBy", u.OverrideBlank(parms["SortExpBy"], 0));
          d.AddParameter("@GroupExpByItem", u.OverrideBlank(parms["GroupExpByItem"], 0));
          d.AddParameter("@ShowZeroTaxes", u.OverrideBlank(parms["ShowZeroTaxes"], 0));
          d.AddParameter("@ShowLineQuantityRate", u.OverrideBlank(parms["ShowLineQuantityRate"], 0));
          d.AddParameter("@HideCompanyName", u.OverrideBlank(parms["HideCompanyName"], 0));
          d.AddParameter("@HideClientName", u.OverrideBlank(parms["HideClientName"], 0));
          d.AddParameter("@ShowProduct", u.OverrideBlank(parms["ShowProduct"], 0));
          d.AddParameter("@ShowDivision", u.OverrideBlank(parms["ShowDivision"], 0));
          d.AddParameter("@ShowBillingSummary", u.OverrideBlank(parms["ShowBillingSummary"], 0));
          d.AddParameter("@ShowCampaign", u.OverrideBlank(parms["ShowCampaign"], 0));
          // Unlike the estimate save, the position and size values here also pass through
          // u.DBValue before being added.
          d.AddParameter("@LogoTop", u.DBValue(u.OverrideBlank(parms["LogoTop"], (double)0, "", 2)));
          d.AddParameter("@LogoLeft", u.DBValue(u.OverrideBlank(parms["LogoLeft"], (double)0, "", 2)));
          d.AddParameter("@LogoHeight", u.DBValue(u.OverrideBlank(parms["LogoHeight"], (double)0, "", 2)));
          d.AddParameter("@LogoWidth", u.DBValue(u.OverrideBlank(parms["LogoWidth"], (double)0, "", 2)));
          d.AddParameter("@CompanyAddressTop", u.DBValue(u.OverrideBlank(parms["CompanyAddressTop"], (double)0, "", 2)));
          d.AddParameter("@CompanyAddressLeft", u.DBValue(u.OverrideBlank(parms["CompanyAddressLeft"], (double)0, "", 2)));
          d.AddParameter("@CompanyAddressWidth", u.DBValue(u.OverrideBlank(parms["CompanyAddressWidth"], (double)0, "", 2)));
          d.AddParameter("@ClientAddressTop", u.DBValue(u.OverrideBlank(parms["ClientAddressTop"], (double)0, "", 2)));
          d.AddParameter("@ClientAddressLeft", u.DBValue(u.OverrideBlank(parms["ClientAddressLeft"], (double)0, "", 2)));
          d.AddParameter("@ClientAddressWidth", u.DBValue(u.OverrideBlank(parms["ClientAddressWidth"], (double)0, "", 2)));
          d.AddParameter("@AddressKey", u.DBValue(u.OverrideBlank(parms["AddressKey"], 0)));
          d.AddParameter("@NumberTop", u.DBValue(u.OverrideBlank(parms["NumberTop"], (double)0, "", 2)));
          d.AddParameter("@NumberLeft", u.DBValue(u.OverrideBlank(parms["NumberLeft"], (double)0, "", 2)));
          d.AddParameter("@ShowInvoiceNum", u.OverrideBlank(parms["ShowInvoiceNum"], 0));
          d.AddParameter("@ShowInvoiceDate", u.OverrideBlank(parms["ShowInvoiceDate"], 0));
          d.AddParameter("@ShowTerms", u.OverrideBlank(parms["ShowTerms"], 0));
          d.AddParameter("@ShowDueDate", u.OverrideBlank(parms["ShowDueDate"], 0));
          d.AddParameter("@LabelTop", u.DBValue(u.OverrideBlank(parms["LabelTop"], (double)0, "", 2)));
          d.AddParameter("@LabelLeft", u.DBValue(u.OverrideBlank(parms["LabelLeft"], (double)0, "", 2)));
          d.AddParameter("@LabelWidth", u.DBValue(u.OverrideBlank(parms["LabelWidth"], (double)0, "", 2)));
          d.AddParameter("@InvoiceLabel", u.DBValue(u.OverrideBlank(parms["InvoiceLabel"], "")));
          d.AddParameter("@InvoiceLabelSize", u.DBValue(u.OverrideBlank(parms["InvoiceLabelSize"], (double)0, "", 2)));
          d.AddParameter("@InvoiceLabelForAll", u.DBValue(u.OverrideBlank(parms["InvoiceLabelForAll"], 0)));
          // Font names default to Arial and sizes to 8 when missing, matching the defaults in the
          // estimate save.
          d.AddParameter("@FontName", u.OverrideBlank(parms["FontName"], "Arial"));
          d.AddParameter("@HeaderFontSize", u.OverrideBlank(parms["HeaderFontSize"], 8));
          d.AddParameter("@DetailFontSize", u.OverrideBlank(parms["DetailFontSize"], 8));
          d.AddParameter("@AddressFont", u.OverrideBlank(parms["AddressFont"], "Arial"));
          d.AddParameter("@AddressSize", u.OverrideBlank(parms["AddressSize"], 8));
          d.AddParameter("@AddressBold", u.OverrideBlank(parms["AddressBold"], 0));
          d.AddParameter("@AddressItalic", u.OverrideBlank(parms["AddressItalic"], 0));
          d.AddParameter("@HeaderFont", u.OverrideBlank(parms["HeaderFont"], "Arial"));
          d.AddParameter("@HeaderSize", u.OverrideBlank(parms["HeaderSize"], 8));
          d.AddParameter("@HeaderBold", u.OverrideBlank(parms["HeaderBold"], 0));
          d.AddParameter("@HeaderItalic", u.OverrideBlank(parms["HeaderItalic"], 0));
          d.AddParameter("@SummaryLineFont", u.OverrideBlank(parms["SummaryLineFont"], "Arial"));
          d.AddParameter("@SummaryLineSize", u.OverrideBlank(parms["SummaryLineSize"], 8));
          d.AddParameter("@SummaryLineBold", u.OverrideBlank(parms["SummaryLineBold"], 0));
          d.AddParameter("@SummaryLineItalic", u.OverrideBlank(parms["SummaryLineItalic"], 0));
          d.AddParameter("@SummaryDescFont", u.OverrideBlank(parms["SummaryDescFont"], "Arial"));
          d.AddParameter("@SummaryDescSize", u.OverrideBlank(parms["SummaryDescSize"], 8));
          d.AddParameter("@SummaryDescBold", u.OverrideBlank(parms["SummaryDescBold"], 0));
          d.AddParameter("@SummaryDescItalic", u.OverrideBlank(parms["SummaryDescItalic"], 0));
          d.AddParameter("@DetailLineFont", u.OverrideBlank(parms["DetailLineFont"], "Arial"));
          d.AddParameter("@DetailLineSize", u.OverrideBlank(parms["DetailLineSize"], 8));
          d.AddParameter("@DetailLineBold", u.OverrideBlank(parms["DetailLineBold"], 0));
          d.AddParameter("@DetailLineItalic", u.OverrideBlank(parms["DetailLineItalic"], 0));
          d.AddParameter("@DetailDescFont", u.OverrideBlank(parms["DetailDescFont"], "Arial")); 
          d.AddParameter("@DetailDescSize", u.OverrideBlank(parms["DetailDescSize"], 8));
          d.AddParameter("@DetailDescBold", u.OverrideBlank(parms["DetailDescBold"], 0));
          d.AddParameter("@DetailDescItalic", u.OverrideBlank(parms["DetailDescItalic"], 0));
          d.AddParameter("@DetailsHeaderFont", u.OverrideBlank(parms["DetailsHeaderFont"], "Arial"));
          d.AddParameter("@DetailsHeaderSize", u.OverrideBlank(parms["DetailsHeaderSize"], 8));
          d.AddParameter("@DetailsHeaderBold", u.OverrideBlank(parms["DetailsHeaderBold"], 0));
          d.AddParameter("@DetailsHeaderItalic", u.OverrideBlank(parms["DetailsHeaderItalic"], 0));
          d.AddParameter("@DetailsFont", u.OverrideBlank(parms["DetailsFont"], "Arial"));
          d.AddParameter("@DetailsSize", u.OverrideBlank(parms["DetailsSize"], 8));
          d.AddParameter("@DetailsBold", u.OverrideBlank(parms["DetailsBold"], 0));
          d.AddParameter("@DetailsItalic", u.OverrideBlank(parms["DetailsItalic"], 0));
          d.AddParameter("@FooterFont", u.OverrideBlank(parms["FooterFont"], "Arial"));
          d.AddParameter("@FooterSize", u.OverrideBlank(parms["FooterSize"], 8));
          d.AddParameter("@FooterBold", u.OverrideBlank(parms["FooterBold"], 0));
          d.AddParameter("@FooterItalic", u.OverrideBlank(parms["FooterItalic"], 0));
          d.AddParameter("@DetailsHeaderBorder", u.OverrideBlank(parms["DetailsHeaderBorder"], 0));
          d.AddParameter("@AddPhoneFaxToAddress", u.OverrideBlank(parms["AddPhoneFaxToAddress"], 0));
          d.AddParameter("@KeepFooterTogether", u.OverrideBlank(parms["KeepFooterTogether"], 0));
          // BC and IO settings come in numbered sets: five group and total pairs for each, eight
          // BC columns and seven IO columns, each column with a width that defaults to 0.
          d.AddParameter("@BCGroup1", u.OverrideBlank(parms["BCGroup1"], 0));
          d.AddParameter("@BCTotal1", u.OverrideBlank(parms["BCTotal1"], 0));
          d.AddParameter("@BCGroup2", u.OverrideBlank(parms["BCGroup2"], 0));
          d.AddParameter("@BCTotal2", u.OverrideBlank(parms["BCTotal2"], 0));
          d.AddParameter("@BCGroup3", u.OverrideBlank(parms["BCGroup3"], 0));
          d.AddParameter("@BCTotal3", u.OverrideBlank(parms["BCTotal3"], 0));
          d.AddParameter("@BCGroup4", u.OverrideBlank(parms["BCGroup4"], 0));
          d.AddParameter("@BCTotal4", u.OverrideBlank(parms["BCTotal4"], 0));
          d.AddParameter("@BCGroup5", u.OverrideBlank(parms["BCGroup5"], 0));
          d.AddParameter("@BCTotal5", u.OverrideBlank(parms["BCTotal5"], 0));
          d.AddParameter("@BCCol1", u.OverrideBlank(parms["BCCol1"], ""));
          d.AddParameter("@BCColWidth1", u.OverrideBlank(parms["BCColWidth1"], (double)0, "", 2));
          d.AddParameter("@BCCol2", u.OverrideBlank(parms["BCCol2"], ""));
          d.AddParameter("@BCColWidth2", u.OverrideBlank(parms["BCColWidth2"], (double)0, "", 2));
          d.AddParameter("@BCCol3", u.OverrideBlank(parms["BCCol3"], ""));
          d.AddParameter("@BCColWidth3", u.OverrideBlank(parms["BCColWidth3"], (double)0, "", 2));
          d.AddParameter("@BCCol4", u.OverrideBlank(parms["BCCol4"], ""));
          d.AddParameter("@BCColWidth4", u.OverrideBlank(parms["BCColWidth4"], (double)0, "", 2));
          d.AddParameter("@BCCol5", u.OverrideBlank(parms["BCCol5"], ""));
          d.AddParameter("@BCColWidth5", u.OverrideBlank(parms["BCColWidth5"], (double)0, "", 2));
          d.AddParameter("@BCCol6", u.OverrideBlank(parms["BCCol6"], ""));
          d.AddParameter("@BCColWidth6", u.OverrideBlank(parms["BCColWidth6"], (double)0, "", 2));
          d.AddParameter("@BCCol7", u.OverrideBlank(parms["BCCol7"], ""));
          d.AddParameter("@BCColWidth7", u.OverrideBlank(parms["BCColWidth7"], (double)0, "", 2));
          d.AddParameter("@BCCol8", u.OverrideBlank(parms["BCCol8"], ""));
          d.AddParameter("@BCColWidth8", u.OverrideBlank(parms["BCColWidth8"], (double)0, "", 2));
          d.AddParameter("@BCHideDetails", u.OverrideBlank(parms["BCHideDetails"], 0));
          d.AddParameter("@BCGroupByOrder", u.OverrideBlank(parms["BCGroupByOrder"], 0));
          d.AddParameter("@IOGroup1", u.OverrideBlank(parms["IOGroup1"], 0));
          d.AddParameter("@IOTotal1", u.OverrideBlank(parms["IOTotal1"], 0));
          d.AddParameter("@IOGroup2", u.OverrideBlank(parms["IOGroup2"], 0));
          d.AddParameter("@IOTotal2", u.OverrideBlank(parms["IOTotal2"], 0));
          d.AddParameter("@IOGroup3", u.OverrideBlank(parms["IOGroup3"], 0));
          d.AddParameter("@IOTotal3", u.OverrideBlank(parms["IOTotal3"], 0));
          d.AddParameter("@IOGroup4", u.OverrideBlank(parms["IOGroup4"], 0));
          d.AddParameter("@IOTotal4", u.OverrideBlank(parms["IOTotal4"], 0));
          d.AddParameter("@IOGroup5", u.OverrideBlank(parms["IOGroup5"], 0));
          d.AddParameter("@IOTotal5", u.OverrideBlank(parms["IOTotal5"], 0));
          d.AddParameter("@IOHideDetails", u.OverrideBlank(parms["IOHideDetails"], 0));
          d.AddParameter("@IOGroupByOrder", u.OverrideBlank(parms["IOGroupByOrder"], 0));
          d.AddParameter("@IOCol1", u.OverrideBlank(parms["IOCol1"], ""));
          d.AddParameter("@IOColWidth1", u.OverrideBlank(parms["IOColWidth1"], (double)0,"", 2));
          d.AddParameter("@IOCol2", u.OverrideBlank(parms["IOCol2"], ""));
          d.AddParameter("@IOColWidth2", u.OverrideBlank(parms["IOColWidth2"], (double)0, "", 2));
          d.AddParameter("@IOCol3", u.OverrideBlank(parms["IOCol3"], ""));
          d.AddParameter("@IOColWidth3", u.OverrideBlank(parms["IOColWidth3"], (double)0, "", 2));
          d.AddParameter("@IOCol4", u.OverrideBlank(parms["IOCol4"], ""));
          d.AddParameter("@IOColWidth4", u.OverrideBlank(parms["IOColWidth4"], (double)0, "", 2));
          d.AddParameter("@IOCol5", u.OverrideBlank(parms["IOCol5"], ""));
          d.AddParameter("@IOColWidth5", u.OverrideBlank(parms["IOColWidth5"], (double)0, "", 2));
          d.AddParameter("@IOCol6", u.OverrideBlank(parms["IOCol6"], ""));
          d.AddParameter("@IOColWidth6", u.OverrideBlank(parms["IOColWidth6"], (double)0, "", 2));
          d.AddParameter("@IOCol7", u.OverrideBlank(parms["IOCol7"], ""));
          d.AddParameter("@IOColWidth7", u.OverrideBlank(parms["IOColWidth7"], (double)0, "", 2));
          // Here Active defaults to 0 when blank, whereas the estimate save passes Active through
          // unchanged.
          d.AddParameter("@Active", u.OverrideBlank(parms["Active"], 0));
          d.AddParameter("@InvoiceNameFontColor", u.OverrideBlank(parms["InvoiceNameFontColor"], ""));
         
          //* save the record
          d.ExecNonQuery("sptInvoiceTemplateUpdate");
          // The code takes d.ReturnValue as the key of the saved or new invoice template and sends
          // it to the client as InvoiceTemplateKey.
          long lastKey = d.ReturnValue;
          data.Add("InvoiceTemplateKey", lastKey);
          
          d.RemoveParameters(false);
          d.AddParameter("newKey", SqlDbType.Int, lastKey);
          string strSQL = "";
          strSQL = "Select TemplateName";
          strSQL += " from tInvoiceTemplate (NOLOCK) ";
          strSQL += " where InvoiceTemplateKey = @newKey";      

          // The query text is built first; the parameter list is then cleared and the key added
          // just before the query runs.
          d.RemoveParameters(false);
          d.AddParameter("newKey", SqlDbType.Int, lastKey);
          DataRow dr = d.ExecuteDataRow(CommandType.Text, strSQL);
          if (d.Populated) {
               data.Add("InvoiceTemplateName", dr["TemplateName"]);
          }

          //* custom logo file copy
          if (lCopy == 1 && lCustomLogo == 1) { //lCopy must already pass sending a 1.  This is an extra safe check
               // A copy of invoice template 8 saved as 31 copies Invoice8 to Invoice31 in the logo
               // folder, if Invoice8 exists, and then flags template 31.
               string sLocation = u.LogoPath();
               //* obtain existing filename like InvoiceKey.ext 
               string sOrigFile = sLogo + u.OverrideBlank(parms["InvoiceTemplateKey"], 0).ToString();
               // lastKey is used because lInvoiceTemplateKey was set to 0 for the copy.
               string sNewFile = sLogo + lastKey.ToString();
               string sTestExist = u.EndsWith(sLocation, "\\") + sOrigFile;
               if (File.Exists(sTestExist)) {
                    //* make a copy of the logo file to match new invoicetemlatekey.ext
                    File.Copy(u.EndsWith(sLocation, "\\") + sOrigFile, u.EndsWith(sLocation, "\\") + sNewFile);
                    d.RemoveParameters(false);
                    d.AddParameter("newKey", SqlDbType.Int, lastKey.ToString());
                    d.ExecNonQuery(CommandType.Text, "UPDATE tInvoiceTemplate SET CustomLogo = 1 WHERE InvoiceTemplateKey = @newKey", true);
               }
          }

          //* return request
          return setResponse();

     }

     /// <summary>
     /// Deletes an invoice template and turns a negative result into an error. A result of -1 is
     /// reported as the code "-1"; any other negative value gets a general message.
     /// </summary>
     public ASObject deleteInvoiceData(ASObject request) {
          //  delete Invoice layout                       
          //*-----------------------------------------------

          //* initialize
          if (!initRequest(request, true)) return response;
          if (!checkAccess("", 0, "adminsetup_billing", true, false, false, "")) return setResponseAccessDenied();

          //* setup parameters
          d.RemoveParameters(false);
          d.AddParameter("@InvoiceTemplateKey", u.OverrideBlank(parms["InvoiceTemplateKey"], 0));

          //* exec
          d.ExecNonQuery("sptInvoiceTemplateDelete");

          //* return
          if (d.ReturnValue < 0) { 
               // Results of zero or above count as success and add nothing to the response.
               switch (d.ReturnValue) {
                    case -1:
                         appendError("-1", "row");
                         break;
                    default:
                         appendError("An error occured while deleting this template", "row");
                         break;
               }
          }

          return setResponse();
     }
     #endregion

     #region NewAddUpdateDelete

     /// <summary>
     /// Lists this company's layouts of the billing entity for the newer layout model.
     /// </summary>
     public ASObject loadLayouts(ASObject request) {
          //* initialize 
          if (!initRequest(request, true)) return response;
          if (!checkAccess("", 0, "adminsetup_billing", true, false, false, "")) return setResponseAccessDenied();

          //* setup package
          if (!loaded("loaded")) {
               string sParams = "adminsetup_billing";
               string sData = "";
               packageSetup(data, "", sParams, sData, "", "");
          }

          //* setup parameters
          d.RemoveParameters(false);
          d.AddParameter("@CompanyKey", companyKey);
          // Every layout in this model is saved with Entity "billing", both here and in
          // UpdateLayoutHeader and addLayout.
          d.AddParameter("@Entity", "billing");
          addTable(d.ExecuteDataTable("sptLayoutGetList"), "list", "");

          //* return request
          return setResponse();
     }

     /// <summary>
     /// Loads everything the layout editor needs for one layout. It sends the header row, an
     /// estimate report and an invoice report, each with its sections and items, plus the billing
     /// line options, the font list and four sets of custom fields. A missing or blank LayoutKey
     /// becomes 0.
     /// </summary>
     public ASObject getLayoutData(ASObject request) {

          if (!initRequest(request, true)) return response;
          if (!loaded("loaded")) {
               string sParams = "adminsetup_billing";
               // UseBillingTitles is requested as package data, alongside the adminsetup_billing
               // right, on the first load only.
               string sData = "UseBillingTitles";
               packageSetup(data, "", sParams, sData, "", "");
          }

          // The same key drives both report queries and the line options query.
          long layoutKey = u.OverrideBlank(parms["LayoutKey"], 0);

          //* estimate report detail //* invoice report detail
          ASObject layoutReport = new ASObject();
          ASObject report;
          // GetReportDetail returns four tables: the layout row, the report row for the entity,
          // its sections and its items. Only the estimate call's first table is used for the
          // header, so it must hold at least one row.
          DataSet ds = GetReportDetail(layoutKey, "estimate");
          data.Add("layout", u.getASObjectFromDataRow(ds.Tables[0].Rows[0], false));
          // When no report exists yet for an entity, an empty object is sent in its place so the
          // client always gets a report value.
          if (ds.Tables[1].Rows.Count > 0) {
               report = u.getASObjectFromDataRow(ds.Tables[1].Rows[0], false);
          }
          else {
               report = new ASObject();
          }          
          // Sections and items are sent as whole tables, which may be empty.
          layoutReport.Add("report", report);
          layoutReport.Add("sections", ds.Tables[2]);
          layoutReport.Add("items", ds.Tables[3]);
          data.Add("estimate", layoutReport);

          layoutReport = new ASObject();
          // The invoice call repeats the estimate steps, but its layout table is not used.
          ds = GetReportDetail(layoutKey, "invoice");
          if (ds.Tables[1].Rows.Count > 0) {
               report = u.getASObjectFromDataRow(ds.Tables[1].Rows[0], false);
          }
          else {
               report = new ASObject();
          }
          layoutReport.Add("report", report);
          layoutReport.Add("sections", ds.Tables[2]);
          layoutReport.Add("items", ds.Tables[3]);
          data.Add("invoice", layoutReport);

           //* line options
           addTable(getEstimateLineOptions(layoutKey), "lines", "");
           // Fonts are sent as "fonts" here, whereas the template edit screens use "font".
           addTable(f.getFontList(), "fonts", "");

          // Each custom field set is found by entity name and company, then loaded for the current
          // user; userKey is converted to int for loadCF.
          CFManager cf = new CFManager();
          long fieldKey = cf.getFieldSetKey("Project", companyKey, 0);
          data.Add("projectCustomFields", cf.loadCF(fieldKey, 0, false, Convert.ToInt32(userKey), "", false, 0));

          fieldKey = cf.getFieldSetKey("Campaign", companyKey, 0);
          data.Add("campaignCustomFields", cf.loadCF(fieldKey, 0, false, Convert.ToInt32(userKey), "", false, 0));

          fieldKey = cf.getFieldSetKey("Retainer", companyKey, 0);
          data.Add("retainerCustomFields", cf.loadCF(fieldKey, 0, false, Convert.ToInt32(userKey), "", false, 0));

          fieldKey = cf.getFieldSetKey("Company", companyKey, 0);
          data.Add("clientCustomFields", cf.loadCF(fieldKey, 0, false, Convert.ToInt32(userKey), "", false, 0));


          return setResponse();          
     }

     /// <summary>
     /// Remote entry point that returns only the billing line options for one layout under "lines",
     /// using the private overload below.
     /// </summary>
     public ASObject getEstimateLineOptions(ASObject request) {
          if (!initRequest(request, true)) return response;
          long layoutKey = u.OverrideBlank(parms["LayoutKey"], 0);

          addTable(getEstimateLineOptions(layoutKey), "lines", "");

          return setResponse();
     }

     /// <summary>
     /// Also stores the result in the shared dt field before returning it.
     /// </summary>
     private DataTable getEstimateLineOptions(long LayoutKey) {
          d.RemoveParameters(false);
          d.AddParameter("@LayoutKey", LayoutKey);
          d.AddParameter("@CompanyKey", companyKey);
          // With LayoutKey 0, addLayout uses this same procedure to get the starting line options
          // for a new layout.
          dt = d.ExecuteDataTable("sptLayoutBillingGet");

          return dt;
     }

     /// <summary>
     /// Both getLayoutData and any subclass can use this; Entity chooses whether the estimate or
     /// invoice report, sections and items come back.
     /// </summary>
     protected DataSet GetReportDetail(long LayoutKey, string Entity) {
          d.RemoveParameters(false);
          d.AddParameter("@LayoutKey", LayoutKey);
          d.AddParameter("@Entity", Entity);
          DataSet ds = d.ExecuteDataset("sptLayoutGetDetail");

          return ds;
     }

     /// <summary>
     /// Saves a whole layout in one transaction: the header, then its billing lines, then the
     /// estimate report and the invoice report with their sections and items. Lines, sections and
     /// items are replaced rather than merged: each set is deleted and written again from the
     /// request. The helpers catch their own exceptions and log them with appendError, so an
     /// "errors" entry in the response decides between rollback and commit.
     /// </summary>
     public ASObject updateData(ASObject request) {

          if (!initRequest(request, true)) return response;
          if (!checkAccess("", 0, "adminsetup_billing", true, false, false, "")) return setResponseAccessDenied();

          // The request must hold layout, lines, and one-element estimateReport and invoiceReport
          // arrays; only invoiceBands and invoiceItems fall back to empty when missing.
          ASObject layout = (ASObject)parms["layout"];
          Array lines = (Array)parms["lines"];
          ASObject estimateReport = (ASObject)((Array)parms["estimateReport"]).GetValue(0);
          Array estimateBands = (Array)parms["estimateBands"];
          Array estimateItems = (Array)parms["estimateItems"];          
          ASObject invoiceReport = (ASObject)((Array)parms["invoiceReport"]).GetValue(0);
          Array invoiceBands = parms["invoiceBands"] == null ? new ArrayList().ToArray() : (Array)parms["invoiceBands"];
          Array invoiceItems = parms["invoiceItems"] == null ? new ArrayList().ToArray() : (Array)parms["invoiceItems"];

          // -9999 marks "not saved"; the key checks below only proceed when a save returned a
          // positive key.
          long layoutKey = -9999;
          long rptKey = -9999;

          // The connection must stay open across all commands so they share one transaction; it is
          // closed by hand after the commit or rollback below.
          d.AutoCloseConnection = false;
          d.BeginTransaction();

          
          // Creates or updates the header; a LayoutKey of 0 in the request leads to a new layout
          // whose key is returned.
          layoutKey = UpdateLayoutHeader(layout);

          // If the header save failed, no lines or reports are touched, but the transaction is
          // still resolved and closed below.
          if (layoutKey > 0) {

               d.RemoveParameters(false);
               d.AddParameter("@LayoutKey", layoutKey);
               // Removes all billing lines of the layout before writing the ones sent, so lines
               // missing from the request are deleted.
               d.ExecNonQuery("sptLayoutBillingDelete");

               // Each line goes through UpdateLayoutBilling, which logs a failing line and keeps
               // going, so one bad line leads to rollback at the end rather than stopping the
               // loop.
               foreach (ASObject line in lines) {
                    UpdateLayoutBilling(line, layoutKey);
               }

               //* estimate report
               rptKey = UpdateLayoutReport(estimateReport, layoutKey);

               // The key is returned to the client so a newly created report can be found on the
               // next save.
               if (rptKey > 0) {
                    response["estimateReportKey"] = rptKey;
                    d.RemoveParameters(false);
                    // Sections and then items of this report are deleted and written again; the
                    // deletes run only when the report save returned a positive key.
                    d.AddParameter("@LayoutReportKey", u.DBValue(rptKey, 0));
                    d.ExecNonQuery("sptLayoutSectionDeleteReportSections");

                    foreach (ASObject section in estimateBands) {
                         UpdateLayoutSection(section, rptKey);
                    }

                    d.RemoveParameters(false);
                    d.AddParameter("@LayoutReportKey", u.DBValue(rptKey, 0));
                    d.ExecNonQuery("sptLayoutItemsDeleteReportItems");

                    foreach (ASObject item in estimateItems) {
                         UpdateLayoutItems(item, rptKey);
                    }
               }

               //* invoice report
               rptKey = UpdateLayoutReport(invoiceReport, layoutKey);
               // rptKey is reused: it now holds the invoice report key, and the same replace steps
               // follow for invoice sections and items.
               if (rptKey > 0) {
                    response["invoiceReportKey"] = rptKey;
                    d.RemoveParameters(false);
                    d.AddParameter("@LayoutReportKey", u.DBValue(rptKey, 0));
                    d.ExecNonQuery("sptLayoutSectionDeleteReportSections");

                    foreach (ASObject section in invoiceBands) {
                         UpdateLayoutSection(section, rptKey);
                    }

                    d.RemoveParameters(false);
                    d.AddParameter("@LayoutReportKey", u.DBValue(rptKey, 0));
                    d.ExecNonQuery("sptLayoutItemsDeleteReportItems");

                    foreach (ASObject item in invoiceItems) {
                         UpdateLayoutItems(item, rptKey);
                    }
               }
          }

          // Any error logged by this call or its helpers rolls back the whole save, so the header,
          // lines and both reports are stored together or not at all.
          if (response.ContainsKey("errors")) {
               d.RollbackTransaction();
          } else {
               d.CommitTransaction();
          }
          // Closing by hand is needed because AutoCloseConnection was turned off above.
          d.CloseConnection();

          // The client receives the layout key even after a rollback; in that case it may be a key
          // the database did not keep, or -9999.
          response["key"] = layoutKey;

          return setResponse();

     }

     /// <summary>
     /// Writes one billing line option for a layout through sptLayoutBillingUpdate. Missing numbers
     /// become 0 and missing text becomes blank, and failures are logged rather than thrown.
     /// </summary>
     private void UpdateLayoutBilling(ASObject line, long layoutKey) {

          try {

               d.RemoveParameters(false);
               d.AddParameter("@LayoutKey", layoutKey);
               d.AddParameter("@Entity", u.OverrideBlank(line["Entity"]));
               d.AddParameter("@EntityKey", u.OverrideBlank(line["EntityKey"], 0));
               d.AddParameter("@ParentEntity", u.OverrideBlank(line["ParentEntity"]));
               d.AddParameter("@ParentEntityKey", u.OverrideBlank(line["ParentEntityKey"], 0));
               d.AddParameter("@DisplayOption", u.OverrideBlank(line["DisplayOption"], 0));
               d.AddParameter("@DisplayOrder", u.OverrideBlank(line["DisplayOrder"], 0));
               d.AddParameter("@LayoutOrder", u.OverrideBlank(line["LayoutOrder"], 0));
               d.AddParameter("@LayoutLevel", u.OverrideBlank(line["LayoutLevel"], 0));
               d.ExecNonQuery("sptLayoutBillingUpdate");
          } catch (Exception ex) {
               // The error carries the line's Entity and EntityKey so the client can point to the
               // line that failed; this logged error is what makes updateData roll back.
               appendError(ex.Message, u.OverrideBlank(line["Entity"]), u.OverrideBlank(line["EntityKey"], 0).ToString());
          }

     }

     /// <summary>
     /// Saves the header and upserts each line without a transaction and without deleting the lines
     /// already stored, so lines left out of the request stay in place.
     /// </summary>
     public ASObject UpdateLayout(ASObject request) {

          if (!initRequest(request, true)) return response;

          ASObject layout = (ASObject)parms["layout"];
          Array lines = (Array)parms["lines"];

          // Lines are written only when the header save returned a positive key.
          long layoutKey = UpdateLayoutHeader(layout);          

          if (layoutKey > 0) {
               foreach (ASObject line in lines) {
                    UpdateLayoutBilling(line, layoutKey);
               }
          }

          return setResponse();

     }
     
     /// <summary>
     /// Creates or updates the layout header and returns its key, or -9999 if the save threw. A
     /// LayoutKey of 0 creates a new layout for the current company.
     /// </summary>
     protected long UpdateLayoutHeader(ASObject layout) {

          long layoutKey = -9999;

          try {
               d.RemoveParameters(false);
               d.AddParameter("@LayoutKey", u.DBValue(layout["LayoutKey"], 0));
               d.AddParameter("@CompanyKey", companyKey);
               d.AddParameter("@LayoutName", u.DBValue(layout["LayoutName"]));               
               d.AddParameter("@Entity", "billing");
               d.AddParameter("@Active", u.OverrideBlank(layout["Active"], 1));
               // estimate specific config options
               d.AddParameter("@TaskDetailOption", u.OverrideBlank(layout["TaskDetailOption"], 0));
               d.AddParameter("@TaskShowTransactions", u.OverrideBlank(layout["TaskShowTransactions"], 0));
               // Active defaults to 1 and EstLineFormat to 2 when the client leaves them out; the
               // task options default to 0.
               d.AddParameter("@EstLineFormat", u.OverrideBlank(layout["EstLineFormat"], 2));

               d.ExecNonQuery("sptLayoutUpdate");
               // The code takes d.ReturnValue as the saved header key, which updateData and
               // UpdateLayout test for a positive value.
               layoutKey = d.ReturnValue;

          } catch (Exception ex) {
               appendError(ex.Message, "row");
          }

          return layoutKey;

     }

     /// <summary>
     /// Saves one report row, estimate or invoice, for a layout and returns its key, or -9999 when
     /// nothing was saved. The watermark arrives as text and is stored as bytes.
     /// </summary>
     protected long UpdateLayoutReport(ASObject report, long layoutKey) {

          long rptKey = -9999;
          string strWatermark = u.OverrideBlank(report["Watermark"], "");
          // Keeps only the text after the last comma, so a data URL such as
          // data:image/png;base64,AAAA gives AAAA. With no comma, LastIndexOf gives -1 and the
          // whole string is kept.
          string watermark = strWatermark.Substring(strWatermark.LastIndexOf(",") + 1);
          byte[] byWatermark = Convert.FromBase64String(watermark);          

          try {
               if (report != null) {
                    // A report without an Entity value is skipped and returns -9999, and
                    // updateData then leaves that report's sections and items untouched.
                    if (u.OverrideBlank(report["Entity"]) != "") {
                         d.RemoveParameters(false);
                         d.AddParameter("@LayoutReportKey", u.DBValue(report["LayoutReportKey"], 0));
                         d.AddParameter("@LayoutKey", u.DBValue(layoutKey));
                         d.AddParameter("@Entity", u.DBValue(report["Entity"]));
                         d.AddParameter("@PaperType", u.DBValue(report["PaperType"]));
                         d.AddParameter("@PaperWidth", u.DBValue(report["PaperWidth"]));
                         d.AddParameter("@PaperHeight", u.DBValue(report["PaperHeight"]));
                         d.AddParameter("@PaperOrientation", u.DBValue(report["PaperOrientation"]));
                         d.AddParameter("@MarginTop", u.DBValue(report["MarginTop"]));
                         d.AddParameter("@MarginBottom", u.DBValue(report["MarginBottom"]));
                         d.AddParameter("@MarginLeft", u.DBValue(report["MarginLeft"]));
                         d.AddParameter("@MarginRight", u.DBValue(report["MarginRight"]));
                         d.AddParameter("@Watermark", SqlDbType.Image, byWatermark);
                         d.AddParameter("@WatermarkSizeMode", u.DBValue(report["WatermarkSizeMode"]));
                         d.AddParameter("@WatermarkAlignment", u.DBValue(report["WatermarkAlignment"]));
                         d.AddParameter("@FontFamily", u.DBValue(report["FontFamily"]));
                         d.AddParameter("@FontSize", u.DBValue(report["FontSize"]));
                         
                         d.ExecNonQuery("sptLayoutReportUpdate");
                         // The code takes d.ReturnValue as the report key that the section and
                         // item rows are attached to.
                         rptKey = d.ReturnValue;
                    }
               }
          }
          catch (Exception ex) {
               appendError(ex.Message, "row");
          }

          return rptKey;
     }

     /// <summary>
     /// Writes one section of a report. Failures are logged rather than thrown, which makes
     /// updateData roll back.
     /// </summary>
     protected void UpdateLayoutSection(ASObject section, long reportKey) {

          try {
               d.RemoveParameters(false);
               d.AddParameter("@LayoutReportKey", u.DBValue(reportKey));
               d.AddParameter("@ElementID", u.DBValue(section["ElementID"]));
               d.AddParameter("@ParentID", u.DBValue(section["ParentID"]));
               d.AddParameter("@ReportTag", u.DBValue(section["ReportTag"]));
               d.AddParameter("@Type", u.DBValue(section["Type"]));
               d.AddParameter("@Name", u.DBValue(section["Name"]));
               d.AddParameter("@BackColor", u.DBValue(section["BackColor"]));
               d.AddParameter("@BorderColor", u.DBValue(section["BorderColor"]));
               d.AddParameter("@BorderStyle", u.DBValue(section["BorderStyle"]));
               // Border, shadow, grow, shrink and keep flags pass through DBBoolValue, while
               // sizes, colours and positions pass through DBValue.
               d.AddParameter("@BorderLeft", u.DBBoolValue(section["BorderLeft"]));
               d.AddParameter("@BorderRight", u.DBBoolValue(section["BorderRight"]));
               d.AddParameter("@BorderTop", u.DBBoolValue(section["BorderTop"]));
               d.AddParameter("@BorderBottom", u.DBBoolValue(section["BorderBottom"]));
               d.AddParameter("@BorderThickness", u.DBValue(section["BorderThickness"]));
               d.AddParameter("@Shadow", u.DBBoolValue(section["Shadow"]));
               d.AddParameter("@X", u.DBValue(section["X"]));
               d.AddParameter("@Y", u.DBValue(section["Y"]));
               d.AddParameter("@Height", u.DBValue(section["Height"]));
               d.AddParameter("@Width", u.DBValue(section["Width"]));
               d.AddParameter("@CanGrow", u.DBBoolValue(section["CanGrow"]));
               d.AddParameter("@CanShrink", u.DBBoolValue(section["CanShrink"]));
               d.AddParameter("@PrintAtBottom", u.DBBoolValue(section["PrintAtBottom"]));
               d.AddParameter("@KeepTogether", u.DBBoolValue(section["KeepTogether"]));

               d.ExecNonQuery("sptLayoutSectionUpdate");

          } catch (Exception ex) {
               appendError(ex.Message, "row");
          }

     }

     /// <summary>
     /// Writes one item of a report, such as text, a line, a shape or an image, through
     /// sptLayoutItemsUpdate. Image data arrives as base64 text and is stored as bytes.
     /// </summary>
     protected void UpdateLayoutItems(ASObject item, long reportKey) {

          string strImage = u.OverrideBlank(item["ImageData"], "");
          // Same comma split as the watermark: text after the last comma of a data URL, or the
          // whole value when there is no comma.
          string image = u.OverrideBlank(strImage.Substring(strImage.LastIndexOf(",") + 1),"");
          byte[] byImage = Convert.FromBase64String(image);
          
          try {
               d.RemoveParameters(false);
               d.AddParameter("@LayoutReportKey", reportKey);
               d.AddParameter("@ElementID", u.DBValue(item["ElementID"]));
               d.AddParameter("@ParentID", u.DBValue(item["ParentID"]));
               d.AddParameter("@ReportTag", u.DBValue(item["ReportTag"]));
               d.AddParameter("@Type", u.DBValue(item["Type"]));
               d.AddParameter("@Name", u.DBValue(item["Name"]));
               d.AddParameter("@BackColor", u.DBValue(item["BackColor"]));
               d.AddParameter("@BorderColor", u.DBValue(item["BorderColor"]));
               d.AddParameter("@BorderStyle", u.DBValue(item["BorderStyle"]));
               d.AddParameter("@BorderLeft", u.DBBoolValue(item["BorderLeft"]));
               d.AddParameter("@BorderRight", u.DBBoolValue(item["BorderRight"]));
               d.AddParameter("@BorderTop", u.DBBoolValue(item["BorderTop"]));
               d.AddParameter("@BorderBottom", u.DBBoolValue(item["BorderBottom"]));
               d.AddParameter("@BorderThickness", u.DBValue(item["BorderThickness"]));
               d.AddParameter("@Shadow", u.DBBoolValue(item["Shadow"]));
               d.AddParameter("@X", u.DBValue(item["X"]));
               d.AddParameter("@Y", u.DBValue(item["Y"]));
               d.AddParameter("@Height", u.DBValue(item["Height"]));
               d.AddParameter("@Width", u.DBValue(item["Width"]));
               d.AddParameter("@Text", u.DBValue(item["Text"]));
               d.AddParameter("@ForeColor", u.DBValue(item["ForeColor"]));
               d.AddParameter("@FontFamily", u.DBValue(item["FontFamily"]));
               d.AddParameter("@FontSize", u.DBValue(item["FontSize"]));
               d.AddParameter("@FontItalic", u.DBBoolValue(item["FontItalic"]));
               d.AddParameter("@FontBold", u.DBBoolValue(item["FontBold"]));
               d.AddParameter("@FontUnderline", u.DBBoolValue(item["FontUnderline"]));
               d.AddParameter("@TextAlign", u.DBValue(item["TextAlign"]));
               d.AddParameter("@LineColor", u.DBValue(item["LineColor"]));
               d.AddParameter("@LineStyle", u.DBValue(item["LineStyle"]));
               d.AddParameter("@LineWeight", u.DBValue(item["LineWeight"]));
               d.AddParameter("@X1", u.DBValue(item["X1"]));
               d.AddParameter("@Y1", u.DBValue(item["Y1"]));
               d.AddParameter("@X2", u.DBValue(item["X2"]));
               d.AddParameter("@Y2", u.DBValue(item["Y2"]));
               d.AddParameter("@CornerRadius", u.DBValue(item["CornerRadius"]));
               d.AddParameter("@ShapeType", u.OverrideBlank(item["ShapeType"]));
               // The bytes are passed with the Image type, and a zero-length array is stored when
               // the item had no image data.
               d.AddParameter("@ImageData", SqlDbType.Image, byImage);
               d.AddParameter("@ImageAlignment", u.DBValue(item["ImageAlignment"]));
               d.AddParameter("@ImageMode", u.DBValue(item["ImageMode"]));
               d.AddParameter("@DataField", u.DBValue(item["DataField"]));
               d.AddParameter("@ConfigData", u.DBValue(item["ConfigData"]));
               d.AddParameter("@WordWrap", u.DBBoolValue(item["WordWrap"]));
               d.AddParameter("@CanGrow", u.DBBoolValue(item["CanGrow"]));
               d.AddParameter("@CanShrink", u.DBBoolValue(item["CanShrink"]));
               d.AddParameter("@DataType", u.DBValue(item["DataType"]));
               d.AddParameter("@DecimalPlaces", u.OverrideBlank(item["DecimalPlaces"], 0));
               d.AddParameter("@ShowCurrencySymbol", u.DBBoolValue(item["ShowCurrencySymbol"]));
               d.AddParameter("@SuppressZeroRow", u.DBBoolValue(item["SuppressZeroRow"]));
               d.AddParameter("@URL", u.DBValue(item["URL"]));

               d.ExecNonQuery("sptLayoutItemsUpdate");

          } catch (Exception ex) {
               appendError(ex.Message, "row");
          }

     }

     /// <summary>
     /// Creates a new layout. If an estimate or invoice layout key to copy from is given, one
     /// procedure makes the copy; otherwise an empty layout is made and seeded with the default
     /// billing lines. The new key goes back as NewLayoutKey.
     /// </summary>
     public virtual ASObject addLayout(ASObject request) {

          if (!initRequest(request, true)) return response;

          string layoutName = u.OverrideBlank(parms["LayoutName"]);
          long copyOptionsKey = u.OverrideBlank(parms["CopyItemOptionsKey"],0);
          long copyEstimateKey = u.OverrideBlank(parms["CopyEstimateLayoutKey"],0);
          long copyInvoiceKey = u.OverrideBlank(parms["CopyInvoiceLayoutKey"], 0);
          
          // Either copy key alone, if positive, chooses the copy path; CopyItemOptionsKey is
          // passed on but does not decide the path.
          if (copyEstimateKey > 0 || copyInvoiceKey > 0) {
               d.RemoveParameters(false);
               d.AddParameter("@LayoutName", layoutName);
               d.AddParameter("@CopyItemOptionsKey", copyOptionsKey);
               d.AddParameter("@CopyEstimateLayoutKey", copyEstimateKey);
               d.AddParameter("@CopyInvoiceLayoutKey", copyInvoiceKey);
               // The code takes d.ReturnValue as the key of the new layout.
               d.ExecNonQuery("sptLayoutCopyFrom");
               data.Add("NewLayoutKey", d.ReturnValue);
          }
          else {
               long layoutKey = -9999;

               try {
                    d.RemoveParameters(false);
                    // Key 0 creates a new header; Active is always 1 for a new layout.
                    d.AddParameter("@LayoutKey", 0);
                    d.AddParameter("@CompanyKey", companyKey);
                    d.AddParameter("@LayoutName", layoutName);
                    d.AddParameter("@Entity", "billing");
                    d.AddParameter("@Active", 1);

                    d.ExecNonQuery("sptLayoutUpdate");
                    layoutKey = d.ReturnValue;

                    d.RemoveParameters(false);
                    // Asking for the line options of layout 0 gives the starting rows that the new
                    // layout is seeded with.
                    d.AddParameter("@LayoutKey", 0);
                    d.AddParameter("@CompanyKey", companyKey);
                    dt = d.ExecuteDataTable("sptLayoutBillingGet");

                    // Lines are numbered in row order starting at 1: three rows get LayoutOrder 1,
                    // 2 and 3, whatever order they had before.
                    int order = 0;
                    foreach (DataRow row in dt.Rows) {
                         order = order + 1;
                         ASObject line = u.getASObjectFromDataRow(row, false);
                         line["LayoutOrder"] = order;
                         UpdateLayoutBilling(line, layoutKey);
                    }
               } catch (Exception ex) {
                    appendError(ex.Message, "row");
               }

               // On failure the client receives -9999 or whatever key was returned before the
               // exception.
               data.Add("NewLayoutKey", layoutKey);
          }

          return setResponse();
     }

     /// <summary>
     /// Reads copy options and the current layout, but only CopyFromEstimate leads to a command.
     /// When it is true, the estimate report row of the current layout gets its LayoutReportKey set
     /// to CopyLayoutKey.
     /// </summary>
     public virtual ASObject copyLayout(ASObject request) {

          if (!initRequest(request, true)) return response;

          ASObject options = (ASObject)parms["Options"];
          ASObject origLayout = (ASObject)parms["OrigLayout"];
          string layoutNameCopy = u.OverrideBlank(options["LayoutNameCopy"]);
          long copyLayoutKey = u.OverrideBlank(options["CopyLayoutKey"], 0);
          // Boolean options default to false when missing or blank.
          bool copyOptions = u.OverrideBlank(options["CopyItemOptions"], false);
          bool copyEstimate = u.OverrideBlank(options["CopyFromEstimate"], false);
          bool copyInvoice = u.OverrideBlank(options["CopyFromInvoice"], false);
          long currentLayoutKey = u.OverrideBlank(origLayout["LayoutKey"], 0);
          
          try {              
               // When CopyFromEstimate is false, the call does nothing except return an empty
               // response.
               if (copyEstimate) {
                    d.RemoveParameters(false);
                    d.AddParameter("@copyLayoutKey", copyLayoutKey);
                    d.AddParameter("@currentLayout", currentLayoutKey);
                    string sSQL = "UPDATE tLayoutReport";
                    sSQL += " SET LayoutReportKey = @copyLayoutKey";
                    sSQL += " WHERE Entity = 'estimate'";
                    sSQL += " AND LayoutKey = @currentLayout";
                    d.ExecNonQuery(CommandType.Text, sSQL, true);
               }
          } catch (Exception ex) {
               appendError(ex.Message, "row");
          }

          return setResponse();

     }

     /// <summary>
     /// Deletes a layout and then, if no error was logged, its billing line options. Negative
     /// results from sptLayoutDelete are turned into messages that name the record type still using
     /// the layout.
     /// </summary>
     public ASObject deleteData(ASObject request) {

          if (!initRequest(request, true)) return response;

          d.RemoveParameters(false);
          d.AddParameter("@LayoutKey", u.OverrideBlank(parms["LayoutKey"], 0));                    
          // The layout delete runs first; the line options are only removed after it succeeds.
          d.ExecNonQuery("sptLayoutDelete");

          // Each code from -1 to -7 is tied to a cause, for example -1 to a project and -5 to an
          // invoice. A negative value outside that range adds no error, so the lines below are
          // still deleted.
          if (d.ReturnValue < 0) {
               string label = "";
               switch (d.ReturnValue) {
                    case -1:
                         label = "a Project";
                         break;
                    case -2:
                         label = "a Company";
                         break;
                    case -3:
                         label = "a Campaign";
                         break;
                    case -4:
                         // -4 has its own message because the layout is the company's default
                         // rather than linked to a record; label stays empty, so the general
                         // message below is skipped.
                         appendError("This layout could not be deleted because it is the Default Layout in your company preferences", "row");
                         break;
                    case -5:
                         label = "an Invoice";
                         break;
                    case -6:
                         label = "an Opportunity";
                         break;
                    case -7:
                         label = "an Estimate";
                         break;
                    default:
                         break;
               }

               // Builds the message from the label, for example "This layout could not be deleted
               // because it is linked to a Campaign" for -3.
               if (label.Length > 0) {
                    appendError("This layout could not be deleted because it is linked to " + label, "row");
               }
          }

          // errorsExist covers every error logged during the call, so any message above stops the
          // line delete.
          if (!errorsExist) {

               d.RemoveParameters(false);
               d.AddParameter("@LayoutKey", u.OverrideBlank(parms["LayoutKey"], 0));             

               d.ExecNonQuery("sptLayoutBillingDelete");
          }

         return setResponse();
     }
    
     #endregion
	}
}
