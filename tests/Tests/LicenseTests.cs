/*
 * Tests the license tool and library against a trial written into a temporary Mono registry. The
 * static constructor points MONO_REGISTRY_PATH at a fresh folder and starts the trial there once,
 * before any fact runs.
 */
using System;
using System.IO;
using PowUploadLicense;
using Xunit;

namespace Tests
{
	public class LicenseTests
	{
		private static readonly string registry = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));

		static LicenseTests()
		{
			Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", registry);
			Site.WriteRegistry(registry);
		}

		[Fact]
		public void WriteRegistryStartsA30DayTrialOnce()
		{
			// The writer stores its values in a values.xml somewhere under the registry folder.
			string record = Directory.GetFiles(registry, "values.xml", SearchOption.AllDirectories)[0];
			string first = File.ReadAllText(record);
			// Running the writer a second time must leave the file unchanged, so the trial's start
			// is never reset.
			Site.WriteRegistry(registry);
			Assert.Equal(first, File.ReadAllText(record));
			Assert.Equal(30, License.DaysRemaining);
		}

		[Fact]
		public void Form1ShowsTheDaysLeftWhenItOpens()
		{
			using (Form1 form = new Form1())
			{
				form.Show();
				// The label shows the 30 days remaining as soon as the form opens.
				Assert.Equal("30", form.Controls["lblLicenseType"].Text);
			}
		}

		[Fact]
		public void IsValidSerialRefusesEmptyAndWrongKeys()
		{
			Assert.False(License.IsValidSerial(""));
			Assert.False(License.IsValidSerial("0000"));
			Assert.False(License.IsValidSerial("123456789"));
			Assert.False(License.IsValidSerial("serial-key"));
		}
	}
}
