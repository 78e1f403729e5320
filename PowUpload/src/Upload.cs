using System;
using System.Configuration;
using System.Web;
using PowUploadLicense;

namespace ElementIT.PowUpload
{
	/// <summary>
	/// The files posted with the current request.
	/// </summary>
	public class Upload
	{
		private readonly UploadedFileCollection files = new UploadedFileCollection();
		private string lastError;

		/// <summary>Takes the files of the current request.</summary>
		public Upload() : this(null, false)
		{
		}

		/// <summary>Takes the files of the current request and records its progress under id.</summary>
		public Upload(string id) : this(id, true)
		{
		}

		private Upload(string id, bool withId)
		{
			if (withId && String.IsNullOrEmpty(id))
			{
				lastError = Constants.idEmpty;
				return;
			}
			if (!License.IsValidSerial(ConfigurationManager.AppSettings[Constants.WebConfigSerialkey]) && License.DaysRemaining == 0)
			{
				lastError = Constants.TrialPeriodEnds;
				return;
			}

			HttpRequest request = HttpContext.Current.Request;
			Progress.Record record = withId ? Progress.Start(id, request.ContentLength) : new Progress.Record();
			HttpFileCollection posted = request.Files;
			for (int i = 0; i < posted.Count; i++)
				files.Add(new UploadedFile(posted.AllKeys[i], posted[i], record));
			record.State = UploadState.Uploaded;
		}

		/// <summary>True when the current request posts files.</summary>
		public static bool IsUploadInitialized()
		{
			return HttpContext.Current.Request.Files.Count > 0;
		}

		public UploadedFileCollection Files
		{
			get { return files; }
		}

		/// <summary>Why the upload was refused, or null.</summary>
		public string LastError
		{
			get { return lastError; }
		}
	}
}
