/*
 * Uploads an image and saves a copy converted to another image format. An upload click stores the
 * posted file in the UploadedFiles folder and points IMGPATH at it. A convert click reads the
 * image path and target format from the posted form, checks that both files lie inside the
 * expected folders, and re-encodes the image, putting its relative path in CONVIMGPATH. A new page
 * object is built for each request, so the source path reaches the convert step through the form.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;

using ElementIT.PowUpload;

namespace ImageProc
{
	public class Convert : System.Web.UI.Page
	{
		protected HtmlInputButton btnConvert;
		protected HtmlInputButton btnUploadFile;
		protected System.Web.UI.HtmlControls.HtmlSelect convertto;
		/// <summary>
		/// Default paths, replaced only after a successful upload or conversion.
		/// </summary>
		protected string IMGPATH = "images/land.jpg";
		protected string CONVIMGPATH = "images/spacer.gif";
		protected System.Random Rand = new Random();

		protected override void OnInit(EventArgs e)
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
			this.btnUploadFile.ServerClick += new EventHandler(this.btnUploadFile_ServerClick);
			this.btnConvert.ServerClick += new System.EventHandler(this.btnConvert_ServerClick);
			this.Load += new System.EventHandler(this.Page_Load);
		}

		private void Page_Load(object sender, System.EventArgs e)
		{
		}

		private void btnUploadFile_ServerClick(object sender, EventArgs e)
		{
			// define upload directory
			string UploadDirectory = Server.MapPath("")  + "\\UploadedFiles\\";

			// upload the file using powerupload
			ElementIT.PowUpload.Upload upload=new ElementIT.PowUpload.Upload();
			if ((upload.Files!=null)&&(upload.Files.Count>0)) 
			{
				ElementIT.PowUpload.UploadedFile file=upload.Files["file1"];
				// Files with any other extension are ignored without a message; ToLower lets
				// ".JPG" match.
				if (Array.IndexOf(new string[] {".jpg", ".jpeg", ".gif", ".png", ".bmp"}, Path.GetExtension(file.SafeFileName).ToLower()) < 0) return;
				file.SaveAs(UploadDirectory + file.SafeFileName,true);
				IMGPATH = "UploadedFiles/" +  file.SafeFileName;
			}                
		}

		private void btnConvert_ServerClick(object sender, EventArgs e)
		{
			if(Request.Form["IMGPATH"] != "")
			{
				IMGPATH = Request.Form["IMGPATH"];
				// define source that will be converted
				string UploadDirectory = Server.MapPath("") + "\\UploadedFiles\\";
				// For IMGPATH "UploadedFiles/cat.png" and convertto "gif", the name is
				// "converted_cat.png.gif".
				string previewImageTemp = "converted_"+ Path.GetFileName(IMGPATH) + "." + Request.Form["convertto"]; 

				string sourcePath = Server.MapPath("") + "\\" + IMGPATH.Replace("/","\\");
				string targetPath = UploadDirectory + previewImageTemp;
				// The source may be anywhere under the page folder, but the output must land in
				// UploadedFiles.
				if (!IsInsideFolder(sourcePath, Server.MapPath("")) || !IsInsideFolder(targetPath, UploadDirectory))
				{
					return;
				}

				// convert image
				System.Drawing.Image img = System.Drawing.Image.FromFile(sourcePath);
				img.Save(targetPath, ParseImageFormat(Request.Form["convertto"]));
				img.Dispose();


				// add to web page
				CONVIMGPATH = "UploadedFiles/" + previewImageTemp;
			}

		}
		private static bool IsInsideFolder(string path, string folder)
		{
			string full = Path.GetFullPath(path);
			string root = Path.GetFullPath(folder);
			if (!root.EndsWith("\\"))
			{
				root += "\\";
			}
			// The appended backslash keeps "UploadedFilesX\a.gif" from matching "UploadedFiles\".
			// The length test rejects the folder itself. The prefix comparison ignores case.
			return full.Length > root.Length && String.Compare(full, 0, root, 0, root.Length, true) == 0;
		}

		private ImageFormat ParseImageFormat(string type)
		{
			switch(type.ToLower())
			{
				case "jpg": return ImageFormat.Jpeg; 
				case "jpeg": return ImageFormat.Jpeg; 
				case "bmp": return ImageFormat.Bmp; 
				case "gif": return ImageFormat.Gif; 
				case "png": return ImageFormat.Png; 
				case "tiff": return ImageFormat.Tiff; 
				case "wmf": return ImageFormat.Wmf; 
				case "emf": return ImageFormat.Emf; 
				case "icon": return ImageFormat.Icon; 
				case "ico": return ImageFormat.Icon;
				case "exif": return ImageFormat.Exif;
				// An unknown type still encodes as JPEG, so the file extension may not match its
				// contents.
				default: return ImageFormat.Jpeg;
			}
		}
	}
}
