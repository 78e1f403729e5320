/*
 * Copies one posted file into a new temp file as soon as it is constructed, adding each chunk to
 * the shared progress Record so a Progress reader sees the percentage grow. After that it exposes
 * the client's metadata, and SaveAs copies the temp file to a destination.
 */
using System;
using System.IO;
using System.Web;
using PowUploadLicense;

namespace ElementIT.PowUpload
{
	/// <summary>
	/// One posted file field, its data kept in a temp file.
	/// </summary>
	public class UploadedFile
	{
		private readonly string fieldName;
		private readonly string fileName;
		private readonly string contentType;
		private readonly int contentLength;
		private readonly string tempFileName;

		internal UploadedFile(string fieldName, HttpPostedFile posted, Progress.Record record)
		{
			this.fieldName = fieldName;
			fileName = posted.FileName;
			contentType = posted.ContentType;
			contentLength = posted.ContentLength;
			// A GUID in N format (32 hex digits) makes a name that is unlikely to exist;
			// FileMode.CreateNew throws rather than overwrite one that does.
			tempFileName = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + Constants.TempFilesExt);

			byte[] buffer = new byte[Constants.DefaultBufferSize];
			using (FileStream temp = new FileStream(tempFileName, FileMode.CreateNew))
			{
				int read;
				while ((read = posted.InputStream.Read(buffer, 0, buffer.Length)) > 0)
				{
					temp.Write(buffer, 0, read);
					// The count adds up across every file of the request, but TotalBytes is the
					// whole request's ContentLength, which also counts boundaries and other
					// fields. So the percentage stays under 100 until the Record is marked
					// Uploaded.
					record.BytesRead += read;
				}
			}
		}

		public string FieldName
		{
			get { return fieldName; }
		}

		/// <summary>The file name as the browser sent it.</summary>
		public string FileName
		{
			get { return fileName; }
		}

		/// <summary>The file path as the browser sent it.</summary>
		public string ClientFilePath
		{
			get { return fileName; }
		}

		public string SafeFileName
		{
			get { return GetSafeName(fileName); }
		}

		public string ContentType
		{
			get { return contentType; }
		}

		public int ContentLength
		{
			get { return contentLength; }
		}

		public string TempFileName
		{
			get { return tempFileName; }
		}

		public void SaveAs(string path)
		{
			SaveAs(path, false);
		}

		public void SaveAs(string path, bool overwrite)
		{
			// Browsers post an empty filename for a file input left blank, and such a field is
			// refused here.
			if (fileName == "") throw new InvalidOperationException(Constants.ClientFilePathEmptyCantRunMethod);
			// GetFullPath resolves a relative path against the current directory, so a bare file
			// name still yields a folder.
			string folder = Path.GetDirectoryName(Path.GetFullPath(path));
			if (!Directory.Exists(folder))
			{
				try
				{
					Directory.CreateDirectory(folder);
				}
				catch (Exception)
				{
					// Any failure to create the folder becomes one IOException naming the folder;
					// the inner exception is not kept.
					throw new IOException(String.Format(Constants.FolderNotFoundAndCantCreate, folder));
				}
			}
			// Checked first so the message names the target; File.Copy with overwrite false would
			// also throw on an existing file.
			if (!overwrite && File.Exists(path)) throw new IOException(String.Format(Constants.FileAlreadyExists, path));
			File.Copy(tempFileName, path, overwrite);
		}

		/// <summary>The file name alone, from a Windows or a Unix client path.</summary>
		public static string GetSafeName(string name)
		{
			// LastIndexOfAny gives -1 when there is no separator, so +1 keeps the whole name. For
			// "C:\Docs\a.txt" it gives 7, and Substring(8) yields "a.txt".
			return name.Substring(name.LastIndexOfAny(new char[] { '\\', '/' }) + 1);
		}
	}
}
