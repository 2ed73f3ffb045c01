' Runs the built StampaTestoSuPdf.exe the way a calling program does: mono, the exe and the raw
' bracketed line, on PDFs made here; then reads the written PDF and the log beside the exe. The
' helpers of U_Utility that no job reaches are called directly.
' The tests share that log, so they stay in one class and run one after another.
Public Class StampaTestoSuPdfTests

    ''' <summary>
    ''' Four levels above the test output folder, then into the Debug net48 build of the program, so
    ''' the tests run the exe that the src project builds.
    ''' </summary>
    Private Shared ReadOnly ExeDir As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "src", "bin", "Debug", "net48"))
    ''' <summary>
    ''' The program's own log beside the exe, shared by every test and never reset between them,
    ''' which is why Run reads only what each run appends.
    ''' </summary>
    Private Shared ReadOnly LogFile As String = Path.Combine(ExeDir, "StampaTestoSuPdfLog.txt")
    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets its own fresh temp folder for
    ''' in.pdf and out.pdf.
    ''' </summary>
    Private ReadOnly Work As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName

    ' A PDF whose page n reads "Original page n".
    Private Function MakePdf(ByVal pages As Integer) As String
        ' Always the same name, so a second call in one test overwrites the first PDF.
        Dim file As String = Path.Combine(Work, "in.pdf")
        Dim doc As New Document(PageSize.A4)
        Using fs As New FileStream(file, FileMode.Create)
            PdfWriter.GetInstance(doc, fs)
            doc.Open()
            For n As Integer = 1 To pages
                ' A new page only before pages after the first, so the PDF has exactly the
                ' requested number of pages.
                If n > 1 Then doc.NewPage()
                doc.Add(New Paragraph("Original page " & n))
            Next
            doc.Close()
        End Using
        Return file
    End Function

    ' Runs the program on the line and returns what it added to the log.
    Private Function Run(ByVal line As String) As String
        Dim before As Long = If(File.Exists(LogFile), New FileInfo(LogFile).Length, 0)
        ' The exe path is quoted so spaces in it survive; the bracketed line is appended
        ' unchanged.
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(ExeDir, "StampaTestoSuPdf.exe") & """ " & line)
        info.UseShellExecute = False
        ' Mono setting that lets the program use Windows-style paths.
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        Using p As Process = Process.Start(info)
            ' Waits up to 120000 ms, two minutes, then fails instead of hanging the suite.
            Assert.True(p.WaitForExit(120000), "the program did not end by itself")
            Assert.Equal(0, p.ExitCode)
        End Using
        Dim text As String = File.ReadAllText(LogFile)
        ' If the log shrank, for example after being moved aside when over three million bytes,
        ' the whole new log is returned instead of a substring past its end.
        Return If(text.Length >= before, text.Substring(CInt(before)), text)
    End Function

    ' The line: source, destination, code, description, title, body 1, body 2, footer (size, X, Y
    ' each), opacity, position, show flag, then the extra strings given.
    Private Function Line(ByVal src As String, ByVal opacity As String, ByVal show As String, ByVal ParamArray extra() As String) As String
        ' 19 fixed strings, so the extra strings start at parameter 20 and come in groups of five:
        ' text, size, X, Y, page list.
        Dim all As String() = {src, Path.Combine(Work, "out.pdf"), "ABC123", "Blue widget", "14", "50", "780", "12", "50", "600", "12", "50", "560", "10", "50", "40", opacity, "1", show}
        ' For example, {"a", "", "b"} becomes "[a][][b]"; an empty string still takes its place as
        ' "[]".
        Return "[" & String.Join("][", all.Concat(extra)) & "]"
    End Function

    Private Function Page(ByVal n As Integer) As String
        Dim reader As New PdfReader(Path.Combine(Work, "out.pdf"))
        Try
            ' Code page 28591 maps each byte to one character, so cover bytes 0x95 show up as \x95
            ' for Cover to match.
            Return Text.Encoding.GetEncoding(28591).GetString(reader.GetPageContent(n))
        Finally
            ' Closed in Finally so out.pdf is not held open when the next Run writes it.
            reader.Close()
        End Try
    End Function

    ' The text drawn in colour rg at size and position x, y.
    Private Shared Function Drawn(ByVal rg As String, ByVal size As Integer, ByVal x As Integer, ByVal y As Integer, ByVal text As String) As String
        ' Matches a fill colour, a font of the given size, a text matrix at x, y and one literal
        ' string, allowing any whitespace or line breaks between the operators.
        Return Regex.Escape(rg) & " rg\s+/\S+ " & size & " Tf\s+1 0 0 1 " & x & " " & y & " Tm\s+\(" & Regex.Escape(text) & "\)Tj"
    End Function

    Private Shared Function Cover(ByVal x As Integer, ByVal y As Integer) As String
        ' Matches a run of 20 to 30 bytes of 0x95 drawn at x, y, in any colour.
        Return "1 0 0 1 " & x & " " & y & " Tm\s+\(\x95{20,30}\)Tj"
    End Function

    <Fact>
    Public Sub StampsTitleBodiesAndFooterOverCoversAndLogsSuccess()
        Dim log As String = Run(Line(MakePdf(2), "1", "0"))

        For n As Integer = 1 To 2
            Dim content As String = Page(n)
            Assert.Contains("Original page " & n, content)
            ' The title is the code, " - " and the description, drawn green at 55, 792, that is 5
            ' right of and 12 above the given 50, 780.
            Assert.Matches(Drawn("0 1 0", 14, 55, 792, "ABC123 - Blue widget"), content)
            Assert.Matches(Drawn("0 1 0", 10, 53, 49, "ABC123"), content)
            ' Covers at X 50, 55 and 60 on the title and footer rows, on every page.
            For Each x As Integer In {50, 55, 60}
                Assert.Matches(Cover(x, 780), content)
                Assert.Matches(Cover(x, 40), content)
            Next
        Next
        Assert.Matches(Drawn("0 0 0", 12, 55, 610, "Blue widget"), Page(1))
        Assert.Matches(Drawn("0 0 0", 12, 55, 569, "ABC123"), Page(1))
        ' The bodies and their cover appear on page 1 only.
        Assert.DoesNotMatch("55 610 Tm|55 569 Tm|" & Cover(50, 600), Page(2))

        Dim expected As String() = {"Start application", "Origine : " & Path.Combine(Work, "in.pdf"), "Destinazione : " & Path.Combine(Work, "out.pdf"), "Elaborazione riuscita.", "End application"}
        Dim at As Integer = 0
        For Each entry As String In expected
            ' Each search starts where the last entry was found, so the entries must appear in
            ' this order.
            at = log.IndexOf(entry, at, StringComparison.Ordinal)
            Assert.True(at >= 0, "log lacks, in order: " & entry)
        Next
    End Sub

    ''' <summary>
    ''' Page lists: "1,3" picks pages, "*" means every page, an empty list draws nothing and pages
    ''' past the end are ignored.
    ''' </summary>
    <Fact>
    Public Sub ExtraStringsFollowTheirPageLists()
        ' Groups 05 to 07 are left empty, so group 08 starts at parameter 55.
        Run(Line(MakePdf(3), "1", "0", {"One", "11", "300", "400", "1,3", "All", "9", "300", "300", "*", "None", "9", "300", "200", "", "Ten", "9", "300", "100", "10,12"}.Concat(Enumerable.Repeat("", 15)).Concat({"Eight", "8", "100", "100", "2"}).ToArray()))

        Dim pages As String() = {Page(1), Page(2), Page(3)}
        ' 300, 400 with size 11 lands at 305, 412.
        Assert.Matches(Drawn("0 0 0", 11, 305, 412, "One"), pages(0))
        Assert.DoesNotContain("(One)", pages(1))
        Assert.Contains("(One)", pages(2))
        Assert.All(pages, Sub(p) Assert.Matches(Drawn("0 0 0", 9, 305, 312, "All"), p))
        Assert.All(pages, Sub(p) Assert.DoesNotContain("(None)", p))
        ' An empty page list also leaves no cover.
        Assert.All(pages, Sub(p) Assert.DoesNotMatch(Cover(300, 200), p))
        Assert.All(pages, Sub(p) Assert.DoesNotContain("(Ten)", p))
        Assert.Matches(Drawn("0 0 0", 8, 105, 112, "Eight"), pages(1))
        Assert.DoesNotContain("(Eight)", pages(0) & pages(2))
    End Sub

    <Fact>
    Public Sub ShowFlagColoursTheCoversAndOpacityGoesIntoTheGraphicState()
        Dim src As String = MakePdf(1)
        Dim out As String = Path.Combine(Work, "out.pdf")

        Run(Line(src, "0", "1"))
        ' Show flag 1 draws the covers black at size 52; opacity 0 still leaves /ca 1 in the file.
        Assert.Matches("0 0 0 rg\s+/\S+ 52 Tf\s+" & Cover(50, 780), Page(1))
        ' The graphic state sits in the page resources, not the content stream, so the whole file
        ' is searched.
        Assert.Matches("/ca 1\b", File.ReadAllText(out))

        Run(Line(src, "0.5", "2"))
        Assert.Matches("1 1 1 rg\s+/\S+ 52 Tf\s+" & Cover(50, 780), Page(1))
        Assert.Matches("/ca 0?\.5\b", File.ReadAllText(out))
    End Sub

    <Fact>
    Public Sub PathnameExtensionIsWhatFollowsTheLastDotOfTheFileName()
        ' Dots inside folder names are ignored; only the last dot of the file name counts.
        Assert.Equal("C:\dati.2024\file.v2", U_Utility.Pathname_NoEstensione("C:\dati.2024\file.v2.pdf"))
        Assert.Equal("pdf", U_Utility.Pathname_OnlyEstensione("C:\dati.2024\file.v2.pdf"))
        Assert.Equal("C:\dati.2024\file", U_Utility.Pathname_NoEstensione("C:\dati.2024\file"))
        ' With no dot, the extension is empty and the whole path is kept.
        Assert.Equal("", U_Utility.Pathname_OnlyEstensione("C:\dati.2024\file"))
    End Sub

    <Fact>
    Public Sub FrenchNumberDropsTheTrunkZeroAfterTheCountryCode()
        Dim mobile As String = "06 12 34 56 78"
        Dim fixed As String = "01 23 45 67 89"
        ' The test expects the call to rewrite the variable in place, for example "06 12 34 56 78"
        ' becomes "+33612345678": spaces dropped and the leading 0 replaced by +33.
        Assert.True(U_Utility.Verifica_e_Formatta_NumeroTelefono(mobile, "FRANCE"))
        Assert.True(U_Utility.Verifica_e_Formatta_NumeroTelefono(fixed, "FRANCE"))
        Assert.Equal("+33612345678", mobile)
        Assert.Equal("+33123456789", fixed)
    End Sub

    <Fact>
    Public Sub MissingSourceLogsTheErrorAndNoSuccess()
        ' Even with a missing source, Run still requires exit code 0.
        Dim log As String = Run(Line(Path.Combine(Work, "missing.pdf"), "1", "0"))

        ' "Error !" must be followed by some non-blank text on the same line.
        Assert.Matches("Error ![^\r\n]*\S", log)
        Assert.DoesNotContain("Elaborazione riuscita.", log)
        Assert.Contains("End application", log)
    End Sub

    <Fact>
    Public Sub LogOverThreeMillionBytesIsMovedAside()
        Dim backup As String = Path.Combine(ExeDir, "StampaTestoSuPdfLog._bk")
        ' One byte over three million, overwriting the shared log.
        File.WriteAllText(LogFile, New String("x"c, 3000001))

        Run(Line(MakePdf(1), "1", "0"))

        Assert.Equal(3000001, New FileInfo(backup).Length)
        ' Here Run returns the whole new log, because it is shorter than the 3000001 bytes
        ' measured before the run.
        Assert.True(New FileInfo(LogFile).Length < 3000, "the log was not started anew")
    End Sub

End Class
