namespace PowUploadCS
{
	using System;
	using System.Web;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;
	using System.IO;

	public class Download : System.Web.UI.Page
	{

		#region Web Form Designer generated code


		private void Page_Load(object sender, System.EventArgs e)
		{
			
			string DownloadFile = Request.QueryString.Get("filepath");
			string LocalFile = ResolveDownloadPath(DownloadFile);
			
			// A rejected path (null) and a file that does not exist get the same message.
			if (LocalFile == null || ! File.Exists(LocalFile))
			{
				Response.Write ("File " + Server.HtmlEncode(DownloadFile) + " not exists!");
			}
			else
			{
				string FullFileName = System.Web.HttpUtility.UrlEncode(Path.GetFileName(LocalFile));
				int ChunkSize = 1024000; 
				FileStream myFile = null;
				BinaryReader br = null;
				try
				{
					try
					{
						myFile = new FileStream(LocalFile, FileMode.Open, FileAccess.Read);
						br = new BinaryReader(myFile);
						long FileSize, counter;
						FileSize = myFile.Length;
				
						Response.ClearContent();
						Response.Buffer = true;
						Response.ContentType = "application/octet-stream"; 
				
						Response.AddHeader("Content-Length", FileSize.ToString());
						if (Request.QueryString.Get("todo") == "view")
							Response.AddHeader("Content-Disposition", "inline; filename=\"" + FullFileName + "\"");
						else
							Response.AddHeader("Content-Disposition", "attachment; filename=\"" + FullFileName + "\"");
						counter = 0;

						while (counter < FileSize) 
						{
							// The final chunk shrinks to the bytes left; a 2,500,000-byte file
							// goes out as 1,024,000, 1,024,000, then 452,000, so counter ends
							// exactly at FileSize.
							if (FileSize < counter + ChunkSize) ChunkSize = (int)(FileSize - counter); 
							Response.BinaryWrite(br.ReadBytes(ChunkSize));
							// Flushing after each chunk sends it on before the next read.
							Response.Flush();
							counter += ChunkSize; 
						}
					}
					catch (Exception) 
					{
						throw;
					}
				} 
				finally
				{
					if (br != null) br.Close(); 
					if (myFile != null) myFile.Close();
				}

			}
		}

		private string ResolveDownloadPath(string filePath)
		{
			if (String.IsNullOrEmpty(filePath)) return null;
			string baseFolder = Path.GetFullPath(Server.MapPath("") + "\\UploadedFiles\\");
			string fullPath;
			try
			{
				fullPath = Path.GetFullPath(Path.Combine(baseFolder, filePath));
			}
			catch (Exception)
			{
				// Any exception while combining or normalizing yields null, which Page_Load
				// reports as a missing file.
				return null;
			}
			// A path like "..\x" normalizes outside baseFolder and fails this prefix check, which
			// ignores case.
			if (!fullPath.StartsWith(baseFolder, StringComparison.OrdinalIgnoreCase)) return null;
			return fullPath;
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
