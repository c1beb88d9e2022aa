/*
 * Drives Form1 end to end. The constructor moves the process into a fresh temporary folder and
 * writes a three-line test.txt. Click presses the form's button, and Run starts qpdf, pdfinfo or
 * pdftotext and returns what it prints. Every click writes all five PDFs, so most tests read back
 * just the file they name.
 */
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using Xunit;

namespace dlltest.Tests
{
	// Each test clicks Form1's button in a fresh working folder holding a test.txt, as a user does,
	// and reads the PDFs back with qpdf and poppler.
	public class Form1Tests
	{
		const string LongLine = "This line is wider than a page can hold, so it is broken over several lines between the margins of the page.";

		public Form1Tests()
		{
			// The working directory is shared by the whole process, so Form1's relative file names
			// land here; a random folder name keeps runs from seeing each other's PDFs.
			Directory.SetCurrentDirectory(Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName);
			// The tabbed line and LongLine give ApAddTxt a tab and a line too wide for one page
			// line.
			File.WriteAllText("test.txt", "First line\n\tTabbed line\n" + LongLine + "\n");
		}

		static void Click(int times = 1)
		{
			using (var form = new Form1())
			{
				// PerformClick raises Click only on a button that can be selected, which needs the
				// form to be shown first.
				form.Show();
				for (int i = 0; i < times; i++)
					((Button)form.Controls[0]).PerformClick();
			}
		}

		static string Run(string tool, string args)
		{
			var p = Process.Start(new ProcessStartInfo(tool, args) { UseShellExecute = false, RedirectStandardOutput = true });
			// Reading all output before WaitForExit keeps a full pipe from stalling the child
			// process.
			string output = p.StandardOutput.ReadToEnd();
			p.WaitForExit();
			return output;
		}

		// The outline as "page:title" entries, in order.
		static string[] Outline(string file)
		{
			// Each match pairs a destpageposfrom1 value with the next title after it, so the
			// result is in outline order, for example 1:bookmark one.
			return Regex.Matches(Run("qpdf", "--json --json-key=outlines " + file), "\"destpageposfrom1\": (\\d+).*?\"title\": \"([^\"]*)\"", RegexOptions.Singleline)
				.Cast<Match>().Select(m => m.Groups[1].Value + ":" + m.Groups[2].Value).ToArray();
		}

		[Fact]
		public void InfoWritesPropertiesAndWrappedText()
		{
			Click();
			string info = Run("pdfinfo", "Information.pdf");
			foreach (var field in new[] { "Title", "Subject", "Author", "Keywords", "Creator" })
				Assert.Matches("(?m)^" + field + ": +" + field + "$", info);
			string text = Run("pdftotext", "Information.pdf -");
			Assert.Contains("First line", text);
			Assert.Contains("Tabbed line", text);
			// Only pieces of LongLine may appear, and more than one output line must be such a
			// piece, which shows the line was wrapped.
			Assert.DoesNotContain(LongLine, text);
			Assert.True(text.Split('\n').Count(l => l.Trim() != "" && LongLine.Contains(l.Trim())) > 1);
		}

		[Fact]
		public void SecurityEncryptsWithBothPasswords()
		{
			Click();
			string encrypt = Run("qpdf", "--json --json-key=encrypt --password=user Security.pdf");
			foreach (var allowed in new[] { "\"bits\": 128", "\"printlow\": true", "\"extract\": true", "\"modifyother\": true", "\"userpasswordmatched\": true" })
				Assert.Contains(allowed, encrypt);
			// Without the user password pdftotext extracts nothing, while -upw user recovers the
			// text.
			Assert.Equal("", Run("pdftotext", "Security.pdf -"));
			Assert.Contains("First line", Run("pdftotext", "-upw user Security.pdf -"));
		}

		[Fact]
		public void BookmarkMarksSampleAndText()
		{
			Click();
			Assert.Equal(new[] { "1:bookmark one", "2:bookmark two" }, Outline("Bookmark.pdf"));
			Assert.Contains("this is a sample!", Run("pdftotext", "-f 1 -l 1 Bookmark.pdf -"));
			Assert.Contains("First line", Run("pdftotext", "-f 2 -l 2 Bookmark.pdf -"));
		}

		[Fact]
		public void AppendAddsAPageOnEachLaterClick()
		{
			Click();
			Assert.Equal("First page", Run("pdftotext", "Append.pdf -").Trim());
			// Append.pdf now exists, so this click takes the ApOpen branch and adds a second page.
			Click();
			Assert.Matches("Pages: +2", Run("pdfinfo", "Append.pdf"));
			Assert.Equal("Appended page", Run("pdftotext", "-f 2 -l 2 Append.pdf -").Trim());
		}

		[Fact]
		public void CompositionLaysOutThreePages()
		{
			Click();
			Assert.Equal(new[] { "1:bookmark one", "2:bookmark two", "3:bookmark three" }, Outline("Composition.pdf"));
			string pages = Run("pdfinfo", "-f 1 -l 3 Composition.pdf");
			Assert.Matches("Page +1 rot: +90", pages);
			Assert.Matches("Page +2 rot: +0", pages);
			Assert.Contains("\"encrypted\": true", Run("qpdf", "--json --json-key=encrypt Composition.pdf"));
			string box = Run("pdftotext", "-f 2 -l 2 Composition.pdf -");
			// szText repeats the phrase four times; all four must appear on page 2, and more than
			// one line shows the box wrapped them.
			Assert.Equal(4, Regex.Matches(box, "this is a sample!").Count);
			Assert.True(box.Trim().Split('\n').Length > 1);
		}

		[Fact]
		public void AFileThatCannotBeCreatedIsSkipped()
		{
			// A folder with the PDF's name is expected to make ApCreate fail for Information.pdf
			// only, while the other four methods still write their files.
			Directory.CreateDirectory("Information.pdf");
			Click();
			Assert.False(File.Exists("Information.pdf"));
			foreach (var written in new[] { "Security.pdf", "Bookmark.pdf", "Append.pdf", "Composition.pdf" })
				Assert.True(File.Exists(written), written);
		}
	}
}
