/*
 * Runs end-to-end tests against the C# sample site, which Site starts as a separate server process
 * and which the tests drive over HTTP. One fixture starts the site with a trial written to its
 * registry and the other without, and each test class shares its running site across its facts.
 * Both classes share one xUnit collection, so they never run in parallel against the same site
 * folder and its UploadedFiles.
 */
using System;
using System.IO;
using System.Net;
using PowUploadLicense;
using Xunit;
using static Tests.Site;

namespace Tests
{
	public class CsSite : Site
	{
		/// <summary>
		/// Passing true writes the trial into the site's own registry before the server starts, so
		/// uploads are accepted.
		/// </summary>
		public CsSite() : base("003_PowUploadCS/src", true) { }
	}

	public class CsSiteWithoutTrial : Site
	{
		/// <summary>
		/// Passing false leaves the registry without a trial, and the test below expects uploads to
		/// be refused.
		/// </summary>
		public CsSiteWithoutTrial() : base("003_PowUploadCS/src", false) { }
	}

	[Collection("003_PowUploadCS")]
	public class CsSiteTests : IClassFixture<CsSite>
	{
		private readonly Site site;

		public CsSiteTests(CsSite site)
		{
			this.site = site;
		}

		[Fact]
		public void IndexLinksEveryPage()
		{
			string page = site.Get("");
			foreach (string link in new[] { "Simpleupload.htm", "Singlepageupload.aspx", "Multiplefilesupload.htm", "ReplaceCode.htm", "Download.aspx" })
				Assert.Contains(link, page);
		}

		[Fact]
		public void SimpleUploadSavesEachFileAndShowsTheComment()
		{
			// The second field is a file input with no file chosen, posted as a browser does it,
			// and it must not be listed as uploaded.
			string page = site.Post("Simpleupload.aspx", F("file1", "simple.txt", "one"), F("file2", "", ""), F("comment", "a note"));
			Assert.Equal("one", site.Saved("simple.txt"));
			Assert.Contains("File field name in the form: <b>file1</b>", page);
			Assert.DoesNotContain("<b>file2</b>", page);
			Assert.Contains("Comment: <b>a note</b>", page);
			// The ampersands check that the page HTML-encodes both the client's file name and the
			// comment.
			page = site.Post("Simpleupload.aspx", F("file1", "Tom & Jerry.txt", "two"), F("comment", "Tom & Jerry"));
			Assert.Contains("File <b>Tom &amp; Jerry.txt</b> was uploaded", page);
			Assert.Contains("Comment: <b>Tom &amp; Jerry</b>", page);
			// A direct request for a saved file must answer 403. WebClient throws on that status,
			// so the code reads it from the exception's response.
			WebException direct = Assert.Throws<WebException>(() => site.Get("UploadedFiles/simple.txt"));
			Assert.Equal(HttpStatusCode.Forbidden, ((HttpWebResponse)direct.Response).StatusCode);
		}

		[Fact]
		public void SinglePageUploadShowsTheFormThenTheResult()
		{
			// A plain GET shows only the form; the POST returns the same page with both the form
			// and the result.
			Assert.DoesNotContain("was uploaded", site.Get("Singlepageupload.aspx"));
			string page = site.Post("Singlepageupload.aspx", F("file1", "single.txt", "two"));
			Assert.Contains("name=\"file1\"", page);
			Assert.Contains("File <b>single.txt</b> was uploaded successfully", page);
			Assert.Equal("two", site.Saved("single.txt"));
		}

		[Fact]
		public void MultipleFilesUploadReportsItsProgress()
		{
			string id = Guid.NewGuid().ToString("N");
			// A fresh GUID id has no Record yet, so the page refreshes itself and shows 0%.
			string progress = site.Get("Progress.aspx?UploadID=" + id);
			Assert.Contains("Refresh", progress);
			Assert.Contains("Uploaded: 0%", progress);
			// The id goes back into the refresh URL still percent-encoded, so its ampersand cannot
			// split the query string.
			Assert.Contains("URL=Progress.aspx?UploadID=a%26b\"", site.Get("Progress.aspx?UploadID=a%26b"));
			string page = site.Post("Multiplefilesupload.aspx?UploadID=" + id, F("file1", "multi1.txt", "3"), F("file2", "multi2.txt", "4"));
			Assert.Contains("File <b>multi2.txt</b> was uploaded successfully", page);
			Assert.Equal("4", site.Saved("multi2.txt"));
			// Once the post has returned, the Record for the id is Uploaded. The page then shows
			// 100%, closes its window and stops refreshing.
			progress = site.Get("Progress.aspx?UploadID=" + id);
			Assert.Contains("top.close()", progress);
			Assert.Contains("Uploaded: 100%", progress);
			Assert.DoesNotContain("Refresh", progress);
		}

		[Fact]
		public void MultipleFilesUploadWithoutUploadIDShowsLastError()
		{
			string page = site.Post("Multiplefilesupload.aspx", F("file1", "noid.txt", "5"));
			// Without an UploadID the page shows the idEmpty error and lists none of the posted
			// files.
			Assert.Contains("Exception: " + Constants.idEmpty, page);
			Assert.DoesNotContain("noid.txt", page);
		}

		[Fact]
		public void ReplaceCodeSavesUnderTheBareNameOfAWindowsOrUnixPath()
		{
			// A fresh GUID name keeps this test apart from files left in the shared UploadedFiles
			// folder by other tests or runs.
			string name = Guid.NewGuid().ToString("N");
			// One client path uses backslashes and the other forward slashes, and each file must
			// be saved under its bare name alone.
			site.Post("ReplaceCode.aspx", F("file1", "C:\\My Documents\\" + name + ".txt", "windows"));
			site.Post("ReplaceCode.aspx", F("file1", "/home/user/" + name + ".doc", "unix"));
			Assert.Equal("windows", site.Saved(name + ".txt"));
			Assert.Equal("unix", site.Saved(name + ".doc"));
		}

		[Fact]
		public void ReplaceCodeRefusesToOverwrite()
		{
			string name = Guid.NewGuid().ToString("N") + ".txt";
			Assert.Contains("File was saved", site.Post("ReplaceCode.aspx", F("file1", name, "first")));
			// The second post reuses the name, so the page must show the refusal and keep the
			// first content on disk.
			Assert.Contains("already exists. Set the overwrite parameter", site.Post("ReplaceCode.aspx", F("file1", name, "second")));
			Assert.Equal("first", site.Saved(name));
		}

		[Fact]
		public void DownloadSendsOnlyFilesInsideUploadedFiles()
		{
			site.Post("Simpleupload.aspx", F("file1", "down.txt", "six"));
			WebClient client = new WebClient();
			Assert.Equal("six", client.DownloadString(site.Url + "Download.aspx?filepath=down.txt&todo=view"));
			Assert.StartsWith("inline", client.ResponseHeaders["Content-Disposition"]);
			client.DownloadString(site.Url + "Download.aspx?filepath=down.txt");
			Assert.StartsWith("attachment", client.ResponseHeaders["Content-Disposition"]);
			// A path that climbs out of the folder, a missing file and an encoded ampersand all
			// get the same not-found text, the last one HTML-encoded.
			Assert.Equal("File ../Web.config not exists!", site.Get("Download.aspx?filepath=../Web.config"));
			Assert.Equal("File none.txt not exists!", site.Get("Download.aspx?filepath=none.txt"));
			Assert.Equal("File A &amp; B.txt not exists!", site.Get("Download.aspx?filepath=A+%26+B.txt"));
		}
	}

	[Collection("003_PowUploadCS")]
	public class CsSiteWithoutTrialTests : IClassFixture<CsSiteWithoutTrial>
	{
		private readonly Site site;

		public CsSiteWithoutTrialTests(CsSiteWithoutTrial site)
		{
			this.site = site;
		}

		[Fact]
		public void UploadIsRefusedWhenTheTrialIsOver()
		{
			string name = Guid.NewGuid().ToString("N") + ".txt";
			// With no trial in the registry, the progress page reports TrialPeriodEnds and the
			// simple page must save nothing.
			Assert.Contains("Exception: " + Constants.TrialPeriodEnds, site.Post("Multiplefilesupload.aspx?UploadID=late", F("file1", name, "7")));
			site.Post("Simpleupload.aspx", F("file1", name, "7"));
			Assert.False(File.Exists(Path.Combine(site.Folder, "UploadedFiles", name)));
		}
	}
}
