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
            bool flag = long.TryParse(context.Request.QueryString["id"], out id) && id > 0;
            if(!flag)
                return;

            Result res = Manager.DefaultManager.Download(new FileInfo(id, 0), false, context);
            flag = res != Result.Success;
            if (!flag)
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
