/*
 * Keeps each upload's progress in a process-wide synchronized table keyed by upload id. Start
 * registers a Record holding the request's total bytes, the file copier adds to BytesRead, and
 * Upload marks the Record Uploaded. Progress looks the Record up once, at construction.
 */
using System;
using System.Collections;

namespace ElementIT.PowUpload
{
	public enum UploadState
	{
		Scheduled,
		Uploading,
		Uploaded
	}

	/// <summary>
	/// The state of the upload that carries an UploadID, as its Upload stores the files.
	/// </summary>
	public class Progress
	{
		/// <summary>
		/// Shared between the copier that writes it and any Progress that reads it for the same id.
		/// </summary>
		internal class Record
		{
			internal long BytesRead;
			internal long TotalBytes;
			internal UploadState State = UploadState.Uploading;
		}

		private static readonly Hashtable records = Hashtable.Synchronized(new Hashtable());
		private readonly Record record;

		public Progress(string id)
		{
			// A Progress made before Start runs for its id keeps a null record, so it reports
			// Scheduled and 0 however the upload advances later.
			if (!String.IsNullOrEmpty(id)) record = (Record)records[id];
		}

		internal static Record Start(string id, long totalBytes)
		{
			Record record = new Record();
			record.TotalBytes = totalBytes;
			records[id] = record;
			return record;
		}

		public UploadState UploadStatus
		{
			get { return record == null ? UploadState.Scheduled : record.State; }
		}

		public int PercentDone
		{
			get
			{
				if (record == null) return 0;
				if (record.State == UploadState.Uploaded) return 100;
				// BytesRead 512 of TotalBytes 2048 gives 512*100/2048 = 25; multiplying first
				// keeps integer division from rounding to 0, and the guard avoids dividing by
				// zero.
				return record.TotalBytes > 0 ? (int)(record.BytesRead * 100 / record.TotalBytes) : 0;
			}
		}
	}
}
