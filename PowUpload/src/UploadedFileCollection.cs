using System.Collections.Generic;

namespace ElementIT.PowUpload
{
	/// <summary>
	/// The file fields of a request, in the order they were posted.
	/// </summary>
	public class UploadedFileCollection
	{
		private readonly List<UploadedFile> files = new List<UploadedFile>();

		internal void Add(UploadedFile file)
		{
			files.Add(file);
		}

		public int Count
		{
			get { return files.Count; }
		}

		public UploadedFile this[int index]
		{
			get { return files[index]; }
		}

		/// <summary>The file of that field, or null when the field was not posted.</summary>
		public UploadedFile this[string fieldName]
		{
			get { return files.Find(delegate(UploadedFile file) { return file.FieldName == fieldName; }); }
		}
	}
}
