namespace PowUploadCS
{
	using System;
	using System.Web;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;

	public class Multiplefilesupload : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.Literal Result;

		private void Page_Load(object sender, System.EventArgs e)
		{
			
			Result.Text = "";

			ElementIT.PowUpload.Upload up = new ElementIT.PowUpload.Upload(Request.QueryString.Get("UploadID"));
			
			if (up.LastError != null)
			{
				Result.Text += "Exception: " + up.LastError.ToString() + " <br><hr>";	
			}
			else
			{
				string upload_folder = Server.MapPath("") + "\\UploadedFiles\\";
				for (int i = 0; i < up.Files.Count; i++) 
				{
					ElementIT.PowUpload.UploadedFile fil = up.Files[i];
					if (fil.SafeFileName != "")
					{
						Result.Text += "File <b>" + Server.HtmlEncode(fil.SafeFileName) + "</b> was uploaded successfully<br>" ;
						Result.Text += "File size: <b>" + fil.ContentLength + " bytes</b><br>" ;
						Result.Text += "File content type: <b>" + Server.HtmlEncode(fil.ContentType) + "</b><br>"  ;
						Result.Text += "File path on the client computer: <b>"  + Server.HtmlEncode(fil.ClientFilePath) + "</b><br>";
						Result.Text += "File field name in form: <b>"  + Server.HtmlEncode(fil.FieldName) + "</b><br>";
						Result.Text += "File temp path: <b>"  + fil.TempFileName + "</b><br>";						
						fil.SaveAs(upload_folder + fil.SafeFileName, true);
						Result.Text += "File was saved to folder <b>" + upload_folder + "</b><br><hr>" ;						
					}
				}
			} 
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
