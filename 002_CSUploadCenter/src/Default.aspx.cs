/*
 * Takes a numeric ID from a text box and, depending on the button, passes the posted file to
 * Manager.DefaultManager.Upload, redirects to the download handler, or calls
 * Manager.DefaultManager.Delete for that ID. Each handler does nothing when ReadID yields 0.
 */
using System;
using System.Web;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using GHDiamond.Web.UploadCenter;

namespace CSUploadCenter
{
    public class _Default : System.Web.UI.Page
    {
        protected HtmlForm form1;
        protected TextBox txtID;
        protected FileUpload FileUpload1;
        protected Button btnUpload;
        protected Button btnDownload;
        protected Button btnDelete;

        /// <summary>
        /// Text that is not a number, or is zero or negative, gives 0 (e.g. "-5" or "abc"), so 0
        /// means there is no usable ID.
        /// </summary>
        private long ReadID()
        {
            long id;
            return (long.TryParse(this.txtID.Text, out id) && id > 0) ? id : 0;
        }

        protected void btnUpload_Click(object sender, EventArgs e)
        {
            long id = ReadID();
            // If no file was chosen, nothing happens and no message is shown.
            if (id > 0 && FileUpload1.HasFile)
            {
                Manager.DefaultManager.Upload(new FileInfo(id, 0), false, FileUpload1.PostedFile);
            }
        } 

        protected void btnDownload_Click(object sender, EventArgs e)
        {
            long id = ReadID();
            if (id > 0)
            {
                // The ID goes in the query string, where DownloadHelper parses it again.
                Response.Redirect("DownloadHelper.ashx?id=" + id.ToString());
            }
        }

        protected void btnDelete_Click(object sender, EventArgs e)
        {
            long id = ReadID();
            if (id > 0)
            {
                Manager.DefaultManager.Delete(new FileInfo(id, 0), false);
            }
        }
    }
}
