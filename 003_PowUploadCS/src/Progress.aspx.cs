namespace PowUploadCS
{
	using System;
	using System.Web;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;

	public class Progress : System.Web.UI.Page
		{

		#region Web Form Designer generated code
		
		protected ElementIT.PowUpload.Progress myProgress;
		protected string ProgressWidth;
		protected int PercentDone ;
		protected string metaRefresh = "" ;
		protected string closeScript = "" ;


		private void Page_Load(object sender, System.EventArgs e)
		{
			Response.Expires = -1;
			Response.CacheControl = "No-cache" ;
			
			myProgress = new ElementIT.PowUpload.Progress(Request.QueryString.Get("UploadID"));
			
			PercentDone = myProgress.PercentDone;
			if (PercentDone > 0)
				ProgressWidth = PercentDone.ToString() + "%";
			else
				ProgressWidth = "1";

			if ((myProgress.UploadStatus == ElementIT.PowUpload.UploadState.Scheduled) 
				|| (myProgress.UploadStatus == ElementIT.PowUpload.UploadState.Uploading))				
				metaRefresh = "<meta http-equiv=\"Refresh\" content=\"1;URL=Progress.aspx?UploadID=" + Server.UrlEncode(Request.QueryString.Get("UploadID")) + "\">";
			else
				closeScript = "<script language='javascript'>top.close();</script>";

		}

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		override protected void OnInit(System.EventArgs e)
		{
			//
			// CODEGEN: This call is required by the ASP.NET Web Form Designer.
			//
			InitializeComponent();
			base.OnInit(e);
		}
		
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{    
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion
	}
}
