namespace PowUploadCS
{
	using System;
	using System.Web;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;

	public class ReplaceCode : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.Literal Result;

		private void Page_Load(object sender, System.EventArgs e)
		{
			Result.Text = "";
			ElementIT.PowUpload.Upload up = new ElementIT.PowUpload.Upload();
			
			ElementIT.PowUpload.UploadedFileCollection files = up.Files;
			ElementIT.PowUpload.UploadedFile fil;
			
			string upload_folder = Server.MapPath("") + "\\UploadedFiles\\";

			fil = files["file1"];
			Result.Text += "File <b>" + Server.HtmlEncode(fil.FileName) + "</b> was uploaded successfully<br>" ;
			Result.Text += "File size: <b>" + fil.ContentLength + " bytes</b><br>" ;
			Result.Text += "File content type: <b>" + Server.HtmlEncode(fil.ContentType) + "</b><br>"  ;
			if (fil.FileName != "")
				fil.SaveAs(upload_folder + ElementIT.PowUpload.UploadedFile.GetSafeName(fil.FileName));
			Result.Text += "File was saved to the folder <b>" + upload_folder + "</b><br>" ;						
		}

		#region Web Form Designer generated code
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
