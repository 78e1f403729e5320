/*
 * Gathers the fixed values of the license tool: message templates with String.Format placeholders,
 * registry and Web.config names, and numeric limits. Every member is a const, so nothing here
 * changes at run time. Of these members, the License class reads only TrialRegistryKey,
 * TrialRegistryValueName and TRIALDAYSCOUNT, and it opens the registry path under the local
 * machine hive.
 */
using System;

namespace PowUploadLicense
{
  internal class Constants
  {
    /// <summary>
    /// Placeholder {0} takes the section name.
    /// </summary>
    internal const string ConfigSectionNotFound = "Section {0} not found in the Web.config file. Specify it at the \"GalriTor.PowUpload\" section.";
    /// <summary>
    /// {0} takes the key name and {1} the section it was looked for in; ConfigKeyIsEmpty below
    /// fills the same two slots.
    /// </summary>
    internal const string ConfigKeyNotFound = "Key {0} not found in the Web.config file. Specify it at the {1} section of the \"GalriTor.PowUpload\" section.";
    internal const string ConfigKeyIsEmpty = "Required key {0} is empty in the Web.config file. Specify it at the {1} section of the \"GalriTor.PowUpload\" section.";
    internal const bool UseMaxFileSizeQuota = true;
    internal const bool UseMaxUploadsCountQuota = true;
    /// <summary>
    /// The size limit is given twice, in MB here and in bytes two lines below as 25 × 1024 × 1024 =
    /// 26214400, so the two must be changed together.
    /// </summary>
    internal const int MaxFileSizeMBIfWrongRegistery = 25;
    internal const int MaxUploadsCountIfWrongRegistery = 3;
    internal const int MaxFileSizeIfWrongRegistery = 26214400;
    /// <summary>
    /// Length of the trial in days. License.DaysRemaining subtracts the elapsed days from it and
    /// reports 0 once more than this many have passed.
    /// </summary>
    internal const int TRIALDAYSCOUNT = 30;
    /// <summary>
    /// Path below the local machine hive, written with escaped backslashes; License both reads the
    /// trial record here and creates it here.
    /// </summary>
    internal const string TrialRegistryKey = "Software\\GalriTor\\PowUpload1";
    /// <summary>
    /// Name of the string value under the key above that holds the encoded start date.
    /// </summary>
    internal const string TrialRegistryValueName = "state";
    internal const string DaysRemainingUnknown = "Unknown (Cannot find the registery record).";
    internal const string BothQuota = "The quota of {0} MB per file and up to {1} concurrent uploads will be used!";
    internal const string SizeQuota = "The quota of {0} MB per file will be used!";
    internal const string UploadsQuota = "The quota of {0} concurrent uploads will be used!";
    /// <summary>
    /// These two begin with a space, so appending them to a sentence keeps a gap before the number.
    /// </summary>
    internal const string DaysRemainingZero = " 0!";
    internal const string DaysRemainingCount = " {0}.";
    internal const string FullLicenseKey = "Full License. Serial key: {0}";
    /// <summary>
    /// {0} takes the rejected key and {1} the day count.
    /// </summary>
    internal const string TrialLicenseKeyDays = "Trial License. Wrong key: {0}! Days remaining: {1}";
    internal const string TrialLicenseDays = "Trial License. Days remaining: {0}";
    internal const string LicenseClassName = "GalriTor.PowUpload.License";
    internal const string WebConfigSerialkey = "serialKey";
    internal const string ExceptionClassName = "GalriTor.PowUpload.PowUploadException";
    internal const int CountApproximatePoints = 20;
    internal const string WebConfigUploadID = "uploadIDQueryField";
    internal const string WebConfigtempPath = "tempPath";
    internal const string WebConfigbufferSize = "bufferSize";
    internal const string StartPosIsGreater = "StartPos is greater than EndPos";
    /// <summary>
    /// 16384 bytes is 16 KB; TEMPBUFFSIZE below is ten times this, 163840.
    /// </summary>
    internal const int DefaultBufferSize = 16384;
    internal const string TempFilesExt = ".tmp";
    internal const string UploadCancelled = "Upload cancelled!";
    internal const int MAXHEADERSIZE = 1000;
    internal const long TEMPBUFFSIZE = 163840;
    internal const string FileIsInTempFolder = "The original file is in the temp folder. Full path of the file: {0}\r\n";
    internal const string FolderNotFoundAndCantCreate = "The folder {0} does not exist and cannot be created!";
    internal const string CantConvertbufferSize = "Cannot convert bufferSize to an integer. Set a correct value of the bufferSize attribute in the Web.config file!";
    internal const string NotRegisteredAndWrongRegistry = "You are running an unregistered version. The days remaining are undefined. ";
    internal const string EmptyValue = "The value cannot be empty";
    internal const string CantUseProgress = "The enableProgressBar attribute in the web.config file is false. You cannot create a Progress class instanse!";
    internal const string idEmpty = "The id parameter cannot be empty.";
    internal const string UploadStateWaiting = "Waiting for upload";
    internal const string UploadStateUploading = "Uploading files";
    internal const string UploadStateComplete = "Upload completed";
    internal const string UploadStateError = "An error was occured";
    internal const string UploadStateCancelled = "Upload canceled";
    internal const string UploadStateRejected = "Upload rejected";
    internal const string ProgressClassName = "GalriTor.PowUpload.Progress";
    internal const string UploadClassName = "GalriTor.PowUpload.Upload";
    internal const string CantFindUploadWithid = "An upload process with the ID {0} has not been initialized.";
    internal const string TrialPeriodEnds = "Trial period is over! Please contact with GalriTor to purchase PowUpload.";
    internal const string UploadModuleNotFound = "PowUpload module not found! You may be forgot to add the <httpModules> section in the Web.config file.";
    internal const string FileNAlreadyExists = "File {0} already exists.";
    internal const string UploadedFileClassName = "GalriTor.PowUpload.UploadedFile";
    internal const string ClientFilePathEmptyCantRunMethod = "The client file path is empty (the file was not selected in the form). You cannot run this method.";
    internal const string FileAlreadyExists = "File {0} already exists. Set the overwrite parameter to \"true\" to overwtite the file.";
    /// <summary>
    /// 4194304 bytes is 4 × 1024 × 1024, that is 4 MB.
    /// </summary>
    internal const int DefaultMaxRequestLen = 4194304;
    internal const string WebConfigProcessPages = "processPages";
    internal const string WebConfigIgnorePages = "ignorePages";
    internal const string WebConfigMinRequestLengthProcess = "minRequestLengthProcess";
    internal const string WebConfigEnableProgressBar = "enableProgressBar";
    internal const string WebConfigThrowErrorsImmediately = "throwErrorsImmediately";
  }
}
