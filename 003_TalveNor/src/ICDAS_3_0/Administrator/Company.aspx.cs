/*
 * Shows and edits one company record and its small logo. On first load it fetches the record
 * through App_Company_List, fills the name and address boxes, and keeps copies of both in hidden
 * fields. It also shows any logo file already on disk. On every request the hidden record id is
 * copied into Session["LogoRecordId"], which names the logo files. Decrypted access-right flags
 * decide whether Edit and Save work and whether the inputs start locked. Uploaded logos are fitted
 * onto a white canvas under the same file name, and Save sends the text to Company_Manage and
 * shows its returned message.
 */
using System;
using System.Data;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using System.Data.SqlClient;
using System.Drawing;

namespace TalveNor.ICDAS_3_0.Administrator
{
    public partial class Company : System.Web.UI.Page
    {
        GeneralFunction objGeneralFunction = new GeneralFunction();

        string strBeforeCompanyName = string.Empty;
        string strBeforeCompanyAddress = string.Empty;
        protected void Page_Load(object sender, EventArgs e)
        {
            // Copies the posted record id into the session before anything else, because the
            // upload and refresh handlers build logo file names from Session["LogoRecordId"]
            // rather than from the hidden field. A value that does not parse leaves the session
            // entry unchanged.
            long lngLogoRecordId;
            if (long.TryParse(hdnRecordId.Value, out lngLogoRecordId))
                Session["LogoRecordId"] = lngLogoRecordId.ToString();
            // Runs on every request, postbacks included, so the access flags reset the controls
            // each time; the Edit and Refresh handlers run after Page_Load and loosen them again
            // for that request.
            AccessRights();
            CALVIVIO_DataLayer objDataLayer = new CALVIVIO_DataLayer();
            objDataLayer.ClearSessionDB();

            if (!IsPostBack)
            {
                lblFormTitle.Text = objGeneralFunction.GetFormTitle();
                // Seeds the key with 1 so the list procedure has something to look up;
                // DisplayOperation then replaces it with the CompanyId of the returned row.
                hdnRecordId.Value = "1";
                DisplayOperation();
                DisplayImage(hdnRecordId.Value, "S");
            }
            else
            {
                // Each partial postback calls the client function afterpostback().
                ScriptManager.RegisterClientScriptBlock(this.Page, GetType(), "CallJS", "afterpostback();", true);
            }
        }
        /// <summary>
        /// Reads the decrypted access string by position: a "0" at index 3 disables Save, and under
        /// the version checked below a "0" at index 2 disables Edit. With no AccessRight session
        /// entry it returns and leaves the controls as the markup set them. Any exception, such as
        /// a string shorter than four characters or a missing ApplicationVersion entry, is
        /// swallowed, and changes already made are kept.
        /// </summary>
        protected void AccessRights()
        {
            try
            {
                if (Session["AccessRight"] == null) return;
                string strAccessRights = clsCryptography.Decrypt(Session["AccessRight"].ToString());
                btnEdit.Visible = false;
                if (strAccessRights.Substring(3, 1) == "0")
                    btnSave.Enabled = false;
                // Under this version the page opens read-only: Edit is shown, Save is off and the
                // inputs stay locked until Edit is pressed.
                if (Session["ApplicationVersion"].ToString() == "3.0.1")
                {
                    btnEdit.Visible = true;
                    btnSave.Enabled = false;
                    PanelDisable();
                    if (strAccessRights.Substring(2, 1) == "0")
                    {
                        btnEdit.Enabled = false;
                    }
                }
            }
            catch (Exception) { }
        }
        /// <summary>
        /// RefreshLogo is a plain HTML element with no Enabled property, so it is locked through
        /// its disabled attribute; PanelEnable removes that same attribute.
        /// </summary>
        protected void PanelDisable()
        {
            txtCompanyName.ReadOnly = true;
            txtAddress.Disabled = true;
            fuplLogosmall.Enabled = false;
            btnLogoRefresh.Enabled = false;
            RefreshLogo.Attributes.Add("disabled", "disabled");
        }
        protected void PanelEnable()
        {
            txtCompanyName.ReadOnly = false;
            txtAddress.Disabled = false;
            fuplLogosmall.Enabled = true;
            btnLogoRefresh.Enabled = true;
            RefreshLogo.Attributes.Remove("disabled");
        }
        protected void DisplayOperation()
        {
            List<SqlParameter> spars = new List<SqlParameter>();
            CALVIVIO_DataLayer objDataLayer = new CALVIVIO_DataLayer();

            spars.Add(objGeneralFunction.GetSqlParameter("@RecordKeyId", hdnRecordId.Value, SqlDbType.BigInt, 0, ParameterDirection.Input));
            spars.Add(objGeneralFunction.GetSqlParameter("@CompanyLevel", 1, SqlDbType.TinyInt, 0, ParameterDirection.Input));

            DataSet dsDisplayOperation = new DataSet();
            dsDisplayOperation = objDataLayer.GetDataSet("App_Company_List", spars.ToArray(), "");
            // A null DataSet is the only case treated as a failed call.
            if (dsDisplayOperation == null)
            {
                objGeneralFunction.BootBoxAlert("ERROR EXECUTING MENU ACCESS RECORDS. PLEASE CONTACT ADMINISTRATOR", this.Page);
            }
            else
            {
                // Only the first row is read. Its CompanyId replaces the seed id in both the
                // hidden field and the session, so logo files are named after the stored id. The
                // name and address also go into hidden fields as the baseline that IsChange
                // compares against.
                hdnRecordId.Value = dsDisplayOperation.Tables[0].Rows[0]["CompanyId"].ToString();
                Session["LogoRecordId"] = hdnRecordId.Value;
                txtCompanyName.Text = dsDisplayOperation.Tables[0].Rows[0]["CompanyName"].ToString();
                txtAddress.Value = dsDisplayOperation.Tables[0].Rows[0]["CompanyAddress"].ToString();
                hdnBeforeCompanyName.Value = dsDisplayOperation.Tables[0].Rows[0]["CompanyName"].ToString();
                hdnBeforeCompanyAddress.Value = dsDisplayOperation.Tables[0].Rows[0]["CompanyAddress"].ToString();

                objDataLayer = null;
                dsDisplayOperation.Dispose();
            }
        }
        /// <summary>
        /// Unlocks the inputs, but enables Save only when index 3 of the access string is "1", so a
        /// user with edit but not save rights can change fields without storing them.
        /// </summary>
        protected void btnEdit_Click(object sender, EventArgs e)
        {
            string strAccessRights = clsCryptography.Decrypt(Session["AccessRight"].ToString());
            PanelEnable();
            if (strAccessRights.Substring(3, 1) == "1")
            {
                btnSave.Enabled = true;
            }
        }
        protected void btnSave_Click(object sender, EventArgs e)
        {
            string strRecordStatusDescription = string.Empty;
            Int64 logNewId = 0;

            // Save rights are checked here against the route's Access value, at the same index 3,
            // rather than against the session string.
            if (this.Page.RouteData.Values["Access"].ToString().Substring(3, 1) == "0")
            {
                objGeneralFunction.BootBoxAlert("ACCESS DENINED", this.Page);
            }
            else
            {
                try
                {
                    List<SqlParameter> SQLParameters = new List<SqlParameter>();
                    CALVIVIO_DataLayer objDataLayer = new CALVIVIO_DataLayer();
                    // The key is sent as the constant 1, the company id comes from
                    // Session["BranchId"] and the record status is always 0.
                    SQLParameters.Add(objGeneralFunction.GetSqlParameter("@hdnRecordKeyId", 1, SqlDbType.BigInt, 0, ParameterDirection.Input));
                    SQLParameters.Add(objGeneralFunction.GetSqlParameter("@CompanyId", Session["BranchId"].ToString(), SqlDbType.BigInt, 0, ParameterDirection.Input));
                    SQLParameters.Add(objGeneralFunction.GetSqlParameter("@CompanyName", txtCompanyName.Text, SqlDbType.NVarChar, 100, ParameterDirection.Input));
                    SQLParameters.Add(objGeneralFunction.GetSqlParameter("@CompanyAddress", txtAddress.Value.Trim().ToString(), SqlDbType.NVarChar, 255, ParameterDirection.Input));
                    SQLParameters.Add(objGeneralFunction.GetSqlParameter("@RecordStatus", 0, SqlDbType.TinyInt, 0, ParameterDirection.Input));
                    SQLParameters.Add(objGeneralFunction.GetSqlParameter("@LoginName", Session["LoginName"].ToString(), SqlDbType.NVarChar, 100, ParameterDirection.Input));
                    SQLParameters.Add(objGeneralFunction.GetSqlParameter("@ReturnMessage", string.Empty, SqlDbType.VarChar, 500, ParameterDirection.Output));
                    SQLParameters.Add(objGeneralFunction.GetSqlParameter("@ReturnId", 0, SqlDbType.BigInt, 0, ParameterDirection.Output));
                    objDataLayer.ExecuteSP("Company_Manage", SQLParameters.ToArray(), out strRecordStatusDescription, out logNewId);
                    // The message returned in strRecordStatusDescription is shown as it is.
                    objGeneralFunction.BootBoxAlert(strRecordStatusDescription, this.Page);
                }
                catch (Exception)
                {
                    objGeneralFunction.BootBoxAlert("ERROR SAVING COMPANY RECORD. PLEASE CONTACT ADMINISTRATOR", this.Page);
                }
            }
        }
        /// <summary>
        /// Returns true when the name differs from its baseline or the trimmed address differs from
        /// its baseline. For example, a baseline address of "North St" and a box holding "North St
        /// " count as unchanged, because only the current value is trimmed.
        /// </summary>
        protected bool IsChange()
        {
            bool isChange = false;
            if (hdnBeforeCompanyName.Value == txtCompanyName.Text && hdnBeforeCompanyAddress.Value == txtAddress.Value.Trim().ToString())
                isChange = false;
            else
                isChange = true;


            return isChange;
        }
        protected void fuplLogosmall_UploadComplete(object sender, AjaxControlToolkit.AjaxFileUploadEventArgs e)
        {
            UploadImage(e.FileName, 100, 70, "S");
        }
        /// <summary>
        /// Writes the upload to CompanyLogo/&lt;LogoRecordId&gt;_Logo_Small.png, then reloads it
        /// and overwrites the same file with a copy scaled without distortion into MaxWidth by
        /// MaxHeight and centred on a white canvas. Errors from either stage are shown as alerts
        /// carrying the exception text instead of being thrown.
        /// </summary>
        protected void UploadImage(string strFileName, double MaxWidth, double MaxHeight, string strType)
        {
            try
            {
                string strOriginalPath = string.Empty;

                #region originalimage_upload
                if (strType == "S")
                {
                    strOriginalPath = Server.MapPath("~/CompanyLogo/" + Session["LogoRecordId"] + "_Logo_Small.png");
                    fuplLogosmall.SaveAs(strOriginalPath);
                }
                fuplLogosmall.Dispose();
                #endregion

                #region thumnailsimage_upload

                try
                {
                    System.Drawing.Image sourceImage = System.Drawing.Image.FromFile(strOriginalPath);
                    int originalW = sourceImage.Width;
                    int originalH = sourceImage.Height;
                    // Portrait images swap the box, so 100 by 70 becomes 70 by 100 and a tall logo
                    // is not squeezed into a wide frame.
                    if (originalW < originalH)
                    {
                        double temp = MaxWidth;
                        MaxWidth = MaxHeight;
                        MaxHeight = temp;
                    }

                    int sourceX = 0, sourceY = 0, destX = 0, destY = 0;
                    float nPercent = 0, nPercentW = 0, nPercentH = 0;

                    // The smaller ratio is the scale that fits both sides, and the space left on
                    // the other axis is split evenly as a margin. Example: a 400 by 200 image in a
                    // 100 by 70 box gives ratios 0.25 and 0.35, so the scale is 0.25, the picture
                    // is 100 by 50 and destY is (70 - 50) / 2 = 10. A 200 by 400 image, after the
                    // swap, gives ratios 0.35 and 0.25, a 50 by 100 picture and destX 10.
                    nPercentW = ((float)MaxWidth / (float)originalW);
                    nPercentH = ((float)MaxHeight / (float)originalH);
                    if (nPercentH < nPercentW)
                    {
                        nPercent = nPercentH;
                        destX = System.Convert.ToInt16((MaxWidth - (originalW * nPercent)) / 2);
                    }
                    else
                    {
                        nPercent = nPercentW;
                        destY = System.Convert.ToInt16((MaxHeight - (originalH * nPercent)) / 2);
                    }

                    int destWidth = (int)(originalW * nPercent);
                    int destHeight = (int)(originalH * nPercent);

                    // The canvas is always the full box size in 24-bit RGB and is cleared to
                    // white, so the margins and any transparent source pixels come out white.
                    Bitmap bmPhoto = new Bitmap(System.Convert.ToInt32(MaxWidth), System.Convert.ToInt32(MaxHeight), System.Drawing.Imaging.PixelFormat.Format24bppRgb);
                    bmPhoto.SetResolution(sourceImage.HorizontalResolution, sourceImage.VerticalResolution);
                    Graphics grPhoto = Graphics.FromImage(bmPhoto);
                    grPhoto.Clear(Color.White);
                    grPhoto.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic;
                    grPhoto.DrawImage(sourceImage, new Rectangle(destX, destY, destWidth, destHeight), new Rectangle(sourceX, sourceY, originalW, originalH), GraphicsUnit.Pixel);
                    grPhoto.Dispose();
                    // The source must be disposed before saving, because an image loaded with
                    // Image.FromFile keeps its file locked and the save below writes to that same
                    // path.
                    sourceImage.Dispose();

                    if (strType == "S")
                        bmPhoto.Save(Server.MapPath("~/CompanyLogo/" + Session["LogoRecordId"] + "_Logo_Small.png"), System.Drawing.Imaging.ImageFormat.Png);
                    else
                        bmPhoto.Save(Server.MapPath("~/CompanyLogo/" + Session["LogoRecordId"] + "_Logo_Big.png"), System.Drawing.Imaging.ImageFormat.Png);
                }
                catch (System.Exception ex)
                {
                    objGeneralFunction.BootBoxAlert(ex.Message, this.Page);
                }
                #endregion
            }
            catch (System.Exception ex)
            {
                objGeneralFunction.BootBoxAlert(ex.Message, this.Page);
            }
        }
        /// <summary>
        /// Redisplays the logo from the session id after an upload and unlocks the inputs as Edit
        /// does, with Save again tied to index 3 of the access string.
        /// </summary>
        protected void btnLogoRefresh_Click(object sender, EventArgs e)
        {
            DisplayImage(Session["LogoRecordId"].ToString(), "S");
            string strAccessRights = clsCryptography.Decrypt(Session["AccessRight"].ToString());
            PanelEnable();
            if (strAccessRights.Substring(3, 1) == "1")
            {
                btnSave.Enabled = true;
            }
        }
        /// <summary>
        /// Points imgLogosmall at the mapped CompanyLogo file only when that file exists; otherwise
        /// the URL is cleared. Only type "S" touches the control.
        /// </summary>
        protected void DisplayImage(string strRecordId, string strImageType)
        {
            string strImagePath = string.Empty;
            if (strImageType == "S")
                strImagePath = Server.MapPath("~/CompanyLogo/" + strRecordId + "_Logo_Small.png");
            else
                strImagePath = Server.MapPath("~/CompanyLogo/" + strRecordId + "_Logo_Big.png");

            if (System.IO.File.Exists(strImagePath))
            {
                if (strImageType == "S")
                {
                    // The tick count added as a query string makes each URL unique, so the browser
                    // fetches the newly written file instead of a cached copy with the same name.
                    imgLogosmall.ImageUrl = "~/CompanyLogo/" + strRecordId + "_Logo_Small.png?" + DateTime.Now.Ticks.ToString();
                    imgLogosmall.DataBind();
                }
            }
            else
            {
                if (strImageType == "S")
                {
                    imgLogosmall.ImageUrl = null;
                    imgLogosmall.DataBind();
                }
            }
        }
    }
}
