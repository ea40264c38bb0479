/*
 * Reads a positive id from the query string and passes it, with the HTTP context, to
 * Manager.DefaultManager.Download. A bad id returns an empty response, and any result other than
 * Success writes a plain-text "Error!".
 */
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using GHDiamond.Web.UploadCenter;

namespace CSUploadCenter
{
    public class DownloadHelper: IHttpHandler
    {
        #region IHttpHandler Members

        public void ProcessRequest(HttpContext context)
        {
            long id;
            if (!long.TryParse(context.Request.QueryString["id"], out id) || id <= 0)
                return;

            Result res = Manager.DefaultManager.Download(new FileInfo(id, 0), false, context);
            if (res == Result.Success)
                return;
            context.Response.ContentType = "text/plain";
            context.Response.Write("Error!");
        }

        public bool IsReusable
        {
            get { return true; }
        }

        #endregion
    }
}
