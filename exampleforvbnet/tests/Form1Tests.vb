' Each test clicks Form1's button in a fresh working folder holding a test.txt, as a user does,
' and reads the PDFs back with qpdf and poppler.
Public Class Form1Tests
	Const LongLine = "This line is wider than a page can hold, so it is broken over several lines between the margins of the page."

	Public Sub New()
		' Each test instance gets its own new random folder under the temp path as the current
		' directory, so the relative names that Form1 writes and the tools read all resolve inside
		' it.
		Directory.SetCurrentDirectory(Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName)
		' The input uses LF line endings and holds one tab-indented line plus LongLine, which the
		' wrapping checks rely on.
		File.WriteAllText("test.txt", "First line" & vbLf & vbTab & "Tabbed line" & vbLf & LongLine & vbLf)
	End Sub

	Private Shared Sub Click(Optional times As Integer = 1)
		Using form As New Form1()
			form.Show()
			For i = 1 To times
				' The form is shown before clicking because PerformClick only raises Click on a
				' button that can be selected, which needs it visible.
				CType(form.Controls(0), Button).PerformClick()
			Next
		End Using
	End Sub

	Private Shared Function Run(tool As String, args As String) As String
		Dim p = Process.Start(New ProcessStartInfo(tool, args) With {.UseShellExecute = False, .RedirectStandardOutput = True})
		' Standard output is read to the end before WaitForExit, so a child whose output fills the
		' pipe cannot block while waiting.
		Dim output = p.StandardOutput.ReadToEnd()
		p.WaitForExit()
		Return output
	End Function

	' The outline as "page:title" entries, in order.
	Private Shared Function Outline(file As String) As String()
		' Singleline lets the lazy .*? cross newlines, pairing each page number with the next
		' title, so "destpageposfrom1": 2 … "title": "bookmark two" becomes "2:bookmark two".
		Return Regex.Matches(Run("qpdf", "--json --json-key=outlines " & file), """destpageposfrom1"": (\d+).*?""title"": ""([^""]*)""", RegexOptions.Singleline).
			Cast(Of Match)().Select(Function(m) m.Groups(1).Value & ":" & m.Groups(2).Value).ToArray()
	End Function

	<Fact>
	Public Sub InfoWritesPropertiesAndWrappedText()
		Click()
		Dim info = Run("pdfinfo", "Information.pdf")
		For Each field In {"Title", "Subject", "Author", "Keywords", "Creator"}
			' Each property must hold its own name, such as "Title:" followed by spaces and
			' "Title".
			Assert.Matches("(?m)^" & field & ": +" & field & "$", info)
		Next
		Dim text = Run("pdftotext", "Information.pdf -")
		Assert.Contains("First line", text)
		Assert.Contains("Tabbed line", text)
		Assert.DoesNotContain(LongLine, text)
		' Lines whose trimmed text is a non-empty piece of LongLine are counted; more than one
		' shows the line was wrapped.
		Assert.True(text.Split(ChrW(10)).Count(Function(l) LongLine.Contains(l.Trim()) AndAlso l.Trim() <> "") > 1)
	End Sub

	<Fact>
	Public Sub SecurityEncryptsWithBothPasswords()
		Click()
		Dim encrypt = Run("qpdf", "--json --json-key=encrypt --password=user Security.pdf")
		For Each allowed In {"""bits"": 128", """printlow"": true", """extract"": true", """modifyother"": true", """userpasswordmatched"": true"}
			Assert.Contains(allowed, encrypt)
		Next
		' Without the user password, pdftotext yields no text at all.
		Assert.Equal("", Run("pdftotext", "Security.pdf -"))
		Assert.Contains("First line", Run("pdftotext", "-upw user Security.pdf -"))
	End Sub

	<Fact>
	Public Sub BookmarkMarksSampleAndText()
		Click()
		Assert.Equal({"1:bookmark one", "2:bookmark two"}, Outline("Bookmark.pdf"))
		Assert.Contains("this is a sample!", Run("pdftotext", "-f 1 -l 1 Bookmark.pdf -"))
		Assert.Contains("First line", Run("pdftotext", "-f 2 -l 2 Bookmark.pdf -"))
	End Sub

	<Fact>
	Public Sub AppendAddsAPageOnEachLaterClick()
		Click()
		Assert.Equal("First page", Run("pdftotext", "Append.pdf -").Trim())
		' The second click runs in the same folder, so it extends the existing Append.pdf rather
		' than starting over.
		Click()
		Assert.Matches("Pages: +2", Run("pdfinfo", "Append.pdf"))
		Assert.Equal("Appended page", Run("pdftotext", "-f 2 -l 2 Append.pdf -").Trim())
	End Sub

	<Fact>
	Public Sub CompositionLaysOutThreePages()
		Click()
		Assert.Equal({"1:bookmark one", "2:bookmark two", "3:bookmark three"}, Outline("Composition.pdf"))
		Dim pages = Run("pdfinfo", "-f 1 -l 3 Composition.pdf")
		Assert.Matches("Page +1 rot: +90", pages)
		Assert.Matches("Page +2 rot: +0", pages)
		Assert.Contains("""encrypted"": true", Run("qpdf", "--json --json-key=encrypt Composition.pdf"))
		Dim box = Run("pdftotext", "-f 2 -l 2 Composition.pdf -")
		Assert.Equal(4, Regex.Matches(box, "this is a sample!").Count)
		' Page 2 must hold the sample text four times, spread over more than one line.
		Assert.True(box.Trim().Split(ChrW(10)).Length > 1)
	End Sub

	<Fact>
	Public Sub AFileThatCannotBeCreatedIsSkipped()
		' A folder with the PDF's name blocks that file, and the other four must still be written.
		Directory.CreateDirectory("Information.pdf")
		Click()
		Assert.False(File.Exists("Information.pdf"))
		For Each written In {"Security.pdf", "Bookmark.pdf", "Append.pdf", "Composition.pdf"}
			Assert.True(File.Exists(written), written)
		Next
	End Sub
End Class
