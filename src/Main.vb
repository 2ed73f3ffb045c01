' Reads a list of parameters by position when the form loads, copies a source PDF to a destination
' path with text stamped onto its pages, and then exits the application. Main_Load fills the
' public fields from ParametriParametro by index, logs the origin and destination, and calls
' pElabora, which passes the two paths, the title font size and the opacity to AddWatermarkText.
' AddWatermarkText opens the source with iTextSharp and walks every page. On each page it draws up
' to eight optional strings on their listed pages, a title and a footer on every page, and two
' body lines on page 1 only. Each text is drawn over a masking run of repeated characters painted
' in black or white, so the new text sits on a blanked band. The start, end, file names, success
' and exception messages all go to one log file in the startup folder.
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports System.IO

''' <summary>
''' Main_Load writes every parameter into these public fields and AddWatermarkText reads them, so
''' all fields must be assigned before pElabora runs; no code here resets them between runs.
''' </summary>
Public Class Main

    'PARAMETRI PDF -----------------------------------------------------------------------------
    ' PRODOTTO
    Public pCodiceProdotto As String
    ''' <summary>
    ''' The product code and description are printed in several places: both together, joined by " -
    ''' ", in the title; the description alone in the first body line; and the code alone in the
    ''' second body line and in the footer.
    ''' </summary>
    Public pDescrizioneProdotto As String
    ''' <summary>
    ''' The font sizes are declared as String but receive numeric conversions, and they are assigned
    ''' back to a Single font size when drawing, so each value goes from text to number, back to
    ''' text and then to Single before it reaches SetFontAndSize.
    ''' </summary>
    Public pDimensioneFontTitolo As String
    ''' <summary>
    ''' Title placement: the masking runs are drawn at x, x+5 and x+10 on line y, and the text at
    ''' x+5 and y+12. With x=100 and y=700 the masks start at 100, 105 and 110, and the text starts
    ''' at (105, 712).
    ''' </summary>
    Public pAsseXTitolo As Single
    Public pAsseYTitolo As Single

    ''' <summary>
    ''' The first body block is drawn on page 1 only. Its masks use size 42, and its text, the
    ''' product description, sits 10 units above the mask line.
    ''' </summary>
    Public pDimensioneFontCorpo1 As String
    Public pAsseXCorpo1 As Single
    Public pAsseYCorpo1 As Single
    ''' <summary>
    ''' The second body block is also drawn on page 1 only, with masks at size 40 and the product
    ''' code 9 units above the mask line.
    ''' </summary>
    Public pDimensioneFontCorpo2 As String
    Public pAsseXCorpo2 As Single
    Public pAsseYCorpo2 As Single

    ''' <summary>
    ''' The footer is drawn on every page, with masks at size 45 and the product code in green at
    ''' x+3 and y+9. Its text therefore starts two units further left than the text of the other
    ''' blocks.
    ''' </summary>
    Public pDimensioneFontPiede As String
    Public pAsseXPiede As Single
    Public pAsseYPiede As Single

    Public pFontSize As Single
    ''' <summary>
    ''' The opacity goes into a single graphics state as both fill and stroke opacity, and that
    ''' state is applied to all the text on every page. Main_Load replaces a 0 with 1.
    ''' </summary>
    Public pOpacita As Single
    ''' <summary>
    ''' Main_Load turns a 0 into 1, and pElabora passes the value on as iPosizione.
    ''' </summary>
    Public pPosizione As Integer
    ' 0000-00-00, A BLOCCHI
    Public pVisualizzaStringa As String

    ''' <summary>
    ''' Each of the eight optional slots has its own text, font size, coordinates and page list. A
    ''' slot whose text is empty is skipped completely, and its page list is checked only when the
    ''' text is non-empty.
    ''' </summary>
    Public pNuovaStringa01 As String
    Public pNuovaStringa01_font As String
    Public pNuovaStringa01_pAsseX As Single
    Public pNuovaStringa01_pAsseY As Single
    ''' <summary>
    ''' The page list is split on commas. A first entry of "*" selects every page; otherwise the
    ''' page number must equal an entry exactly. For example, "1,3" stamps pages 1 and 3. Spaces are
    ''' kept, so with "1, 3" the entry " 3" does not match page 3.
    ''' </summary>
    Public pNuovaStringa01_pagine As String

    Public pNuovaStringa02 As String
    Public pNuovaStringa02_font As String
    Public pNuovaStringa02_pAsseX As Single
    Public pNuovaStringa02_pAsseY As Single
    Public pNuovaStringa02_pagine As String

    Public pNuovaStringa03 As String
    Public pNuovaStringa03_font As String
    Public pNuovaStringa03_pAsseX As Single
    Public pNuovaStringa03_pAsseY As Single
    Public pNuovaStringa03_pagine As String

    Public pNuovaStringa04 As String
    Public pNuovaStringa04_font As String
    Public pNuovaStringa04_pAsseX As Single
    Public pNuovaStringa04_pAsseY As Single
    Public pNuovaStringa04_pagine As String

    Public pNuovaStringa05 As String
    Public pNuovaStringa05_font As String
    Public pNuovaStringa05_pAsseX As Single
    Public pNuovaStringa05_pAsseY As Single
    Public pNuovaStringa05_pagine As String

    Public pNuovaStringa06 As String
    Public pNuovaStringa06_font As String
    Public pNuovaStringa06_pAsseX As Single
    Public pNuovaStringa06_pAsseY As Single
    Public pNuovaStringa06_pagine As String

    Public pNuovaStringa07 As String
    Public pNuovaStringa07_font As String
    Public pNuovaStringa07_pAsseX As Single
    Public pNuovaStringa07_pAsseY As Single
    Public pNuovaStringa07_pagine As String

    Public pNuovaStringa08 As String
    Public pNuovaStringa08_font As String
    Public pNuovaStringa08_pAsseX As Single
    Public pNuovaStringa08_pAsseY As Single
    Public pNuovaStringa08_pagine As String
    '--------------------------------------------

    ' PARAMETRI ADDIZIONALI
    Public CopriStringa As String

    ''' <summary>
    ''' nPag01 to nPag08 hold the split page lists of the eight slots, and each AddWatermarkText
    ''' call fills them again from the _pagine fields.
    ''' </summary>
    Public nPag01() As String
    Public nPag02() As String
    Public nPag03() As String
    Public nPag04() As String
    Public nPag05() As String
    Public nPag06() As String
    Public nPag07() As String
    Public nPag08() As String
    ''' <summary>
    ''' currPagina holds the current page number as text, so that Array.IndexOf compares it with the
    ''' String entries of the page lists.
    ''' </summary>
    Public currPagina As String
    '--------------------------------------------

    Private Sub Main_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'scrive log: intestazione
        File_AddLog(Path_AddSlash(Application.StartupPath) & "StampaTestoSuPdfLog.txt", "TXTPDF", ".", False)
        File_AddLog(Path_AddSlash(Application.StartupPath) & "StampaTestoSuPdfLog.txt", "TXTPDF", "-----------------", False)
        File_AddLog(Path_AddSlash(Application.StartupPath) & "StampaTestoSuPdfLog.txt", "TXTPDF", "Start application", False)

        ' Parametri_SeparaQuadre is called before the first ParametriParametro read. The positions
        ' read below are: 1 source, 2 destination, 3 product code, 4 description, 5 to 16 font
        ' size, x and y for the title, body 1, body 2 and footer, 17 opacity, 18 position, 19
        ' display flag, and 20 to 59 five values for each of the eight slots.
        Parametri_SeparaQuadre()
        'nome file origine
        labPdfOrigine.Text = ParametriParametro(1)
        'nome file destinazione
        labPdfDestinazione.Text = ParametriParametro(2)
        ' Position 3 feeds both labTesto and pCodiceProdotto. The labels also hold the two file
        ' paths, which pElabora reads back from them.
        labTesto.Text = ParametriParametro(3)

        '--------------------------------------------
        'PARAMETRI PDF
        'PARAMETRI PRODOTTO
        pCodiceProdotto = ParametriParametro(3)
        pDescrizioneProdotto = ParametriParametro(4)
        ' Four groups of three values (font size, x, y) occupy positions 5 to 16, in the order
        ' title, body 1, body 2, footer.
        pDimensioneFontTitolo = Num_Cv_StToNum(ParametriParametro(5))
        pAsseXTitolo = Num_Cv_StToNum(ParametriParametro(6))
        pAsseYTitolo = Num_Cv_StToNum(ParametriParametro(7))

        pDimensioneFontCorpo1 = Num_Cv_StToNum(ParametriParametro(8))
        pAsseXCorpo1 = Num_Cv_StToNum(ParametriParametro(9))
        pAsseYCorpo1 = Num_Cv_StToNum(ParametriParametro(10))

        pDimensioneFontCorpo2 = Num_Cv_StToNum(ParametriParametro(11))
        pAsseXCorpo2 = Num_Cv_StToNum(ParametriParametro(12))
        pAsseYCorpo2 = Num_Cv_StToNum(ParametriParametro(13))

        pDimensioneFontPiede = Num_Cv_StToNum(ParametriParametro(14))
        pAsseXPiede = Num_Cv_StToNum(ParametriParametro(15))
        pAsseYPiede = Num_Cv_StToNum(ParametriParametro(16))

        ' An opacity that converts to 0 would make every stamped element fully transparent.
        pOpacita = Num_Cv_StToNum(ParametriParametro(17))
        ' Replacing 0 with 1 makes the text fully opaque when no usable opacity is given.
        If pOpacita = 0 Then
            pOpacita = 1
        End If
        ' The same rule applies here: a value that converts to 0 is replaced with 1.
        pPosizione = Num_Cv_StToNum(ParametriParametro(18))
        If pPosizione = 0 Then
            pPosizione = 1
        End If

        ' 0000-00-00, A BLOCCHI
        pVisualizzaStringa = Num_Cv_StToNum(ParametriParametro(19))

        ' Each slot reads five consecutive positions starting at 20 + 5 × (slot − 1), in the order
        ' text, font size, x, y, page list. Slot 3, for example, reads positions 30 to 34. The
        ' text and the page list are kept as raw strings, while the other three values are
        ' converted.
        pNuovaStringa01 = ParametriParametro(20)
        pNuovaStringa01_font = Num_Cv_StToNum(ParametriParametro(21))
        pNuovaStringa01_pAsseX = Num_Cv_StToNum(ParametriParametro(22))
        pNuovaStringa01_pAsseY = Num_Cv_StToNum(ParametriParametro(23))
        ' The page list stays unparsed here and is split on commas inside AddWatermarkText.
        pNuovaStringa01_pagine = ParametriParametro(24)

        pNuovaStringa02 = ParametriParametro(25)
        pNuovaStringa02_font = Num_Cv_StToNum(ParametriParametro(26))
        pNuovaStringa02_pAsseX = Num_Cv_StToNum(ParametriParametro(27))
        pNuovaStringa02_pAsseY = Num_Cv_StToNum(ParametriParametro(28))
        pNuovaStringa02_pagine = ParametriParametro(29)

        pNuovaStringa03 = ParametriParametro(30)
        pNuovaStringa03_font = Num_Cv_StToNum(ParametriParametro(31))
        pNuovaStringa03_pAsseX = Num_Cv_StToNum(ParametriParametro(32))
        pNuovaStringa03_pAsseY = Num_Cv_StToNum(ParametriParametro(33))
        pNuovaStringa03_pagine = ParametriParametro(34)

        pNuovaStringa04 = ParametriParametro(35)
        pNuovaStringa04_font = Num_Cv_StToNum(ParametriParametro(36))
        pNuovaStringa04_pAsseX = Num_Cv_StToNum(ParametriParametro(37))
        pNuovaStringa04_pAsseY = Num_Cv_StToNum(ParametriParametro(38))
        pNuovaStringa04_pagine = ParametriParametro(39)

        pNuovaStringa05 = ParametriParametro(40)
        pNuovaStringa05_font = Num_Cv_StToNum(ParametriParametro(41))
        pNuovaStringa05_pAsseX = Num_Cv_StToNum(ParametriParametro(42))
        pNuovaStringa05_pAsseY = Num_Cv_StToNum(ParametriParametro(43))
        pNuovaStringa05_pagine = ParametriParametro(44)

        pNuovaStringa06 = ParametriParametro(45)
        pNuovaStringa06_font = Num_Cv_StToNum(ParametriParametro(46))
        pNuovaStringa06_pAsseX = Num_Cv_StToNum(ParametriParametro(47))
        pNuovaStringa06_pAsseY = Num_Cv_StToNum(ParametriParametro(48))
        pNuovaStringa06_pagine = ParametriParametro(49)

        pNuovaStringa07 = ParametriParametro(50)
        pNuovaStringa07_font = Num_Cv_StToNum(ParametriParametro(51))
        pNuovaStringa07_pAsseX = Num_Cv_StToNum(ParametriParametro(52))
        pNuovaStringa07_pAsseY = Num_Cv_StToNum(ParametriParametro(53))
        pNuovaStringa07_pagine = ParametriParametro(54)

        pNuovaStringa08 = ParametriParametro(55)
        pNuovaStringa08_font = Num_Cv_StToNum(ParametriParametro(56))
        pNuovaStringa08_pAsseX = Num_Cv_StToNum(ParametriParametro(57))
        pNuovaStringa08_pAsseY = Num_Cv_StToNum(ParametriParametro(58))
        ' Slot 8 ends at position 59, the highest position read.
        pNuovaStringa08_pagine = ParametriParametro(59)

        'scrive log
        File_AddLog(Path_AddSlash(Application.StartupPath) & "StampaTestoSuPdfLog.txt", "TXTPDF", "Origine : " + labPdfOrigine.Text, False)
        ' The job runs synchronously inside the Load handler, so "End application" is logged only
        ' after the output is finished or the failure has been logged.
        File_AddLog(Path_AddSlash(Application.StartupPath) & "StampaTestoSuPdfLog.txt", "TXTPDF", "Destinazione : " + labPdfDestinazione.Text, False)

        'esegue stampa testo in pdf
        pElabora()

        'scrive log
        File_AddLog(Path_AddSlash(Application.StartupPath) & "StampaTestoSuPdfLog.txt", "TXTPDF", "End application", False)
        ' After the closing separator the application exits, so the form closes without waiting
        ' for any user action.
        File_AddLog(Path_AddSlash(Application.StartupPath) & "StampaTestoSuPdfLog.txt", "TXTPDF", "-----------------", False)

        ' esce
        Application.Exit()

    End Sub

    ''' <summary>
    ''' Stamps the PDF using the paths held in the labels. It logs a success line only when
    ''' AddWatermarkText returns True; on failure, AddWatermarkText has already logged the exception
    ''' message.
    ''' </summary>
    Private Sub pElabora()

        ' Passing Nothing as the font makes AddWatermarkText fall back to Helvetica. Passing
        ' Nothing as the color does no harm, because every drawing step assigns a color before
        ' SetColorFill. pDimensioneFontTitolo is a String and is converted to Single for the call.
        If AddWatermarkText(labPdfOrigine.Text, labPdfDestinazione.Text, labTesto.Text, Nothing, pDimensioneFontTitolo, Nothing, pOpacita, 45, pPosizione) Then

            'scrive log
            File_AddLog(Path_AddSlash(Application.StartupPath) & "StampaTestoSuPdfLog.txt", "TXTPDF", "Elaborazione riuscita.", False)
        End If
    End Sub

    ''' <summary>
    ''' creates a pdf copy of source file with watermark text, using this parameters:
    ''' </summary>
    ''' <param name="sourceFile">Full path of the pdf file to watermark</param>
    ''' <param name="outputFile">The path of the output pdf file</param>
    ''' <param name="watermarkText">The watermark text</param>
    ''' <param name="watermarkFont">Font to write watermark with</param>
    ''' <param name="watermarkFontSize">The write site of the watermarktext</param>
    ''' <param name="watermarkFontColor">Color of the watermark text</param>
    ''' <param name="watermarkFontOpacity">Opacity of the watermark</param>
    ''' <param name="watermarkRotation">Rotation of the watermark</param>
    ''' <returns>(true) if operator done succesful.</returns>
    Private Function AddWatermarkText( _
        ByVal sourceFile As String, _
        ByVal outputFile As String, _
        ByVal watermarkText As String, _
        Optional ByVal watermarkFont As BaseFont = Nothing, _
        Optional ByVal watermarkFontSize As Single = 14, _
        Optional ByVal watermarkFontColor As BaseColor = Nothing, _
        Optional ByVal watermarkFontOpacity As Single = 1.0F, _
        Optional ByVal watermarkRotation As Single = 45, _
        Optional ByVal iPosizione As Integer = 1) As Boolean

        ' retValue stays False unless every page is drawn and both the stamper and the reader are
        ' closed without an exception.
        Dim retValue As Boolean = False
        Dim pdfReader As PdfReader = Nothing
        Dim pdfStamper As PdfStamper = Nothing
        Dim graphicStateWatermark As PdfGState = Nothing
        Dim pdfContentByte As PdfContentByte = Nothing
        Dim pdfPageSize As Rectangle = Nothing

        Dim _NumberOfPages As Integer = 0
        Dim i As Integer
        Dim stato As Boolean

        Try
            ' Create PDF reader and writer instances
            pdfReader = New PdfReader(sourceFile)
            pdfPageSize = pdfReader.GetPageSizeWithRotation(1)

            ' FileMode.Create overwrites any existing file at outputFile. PdfStamper writes a copy
            ' of every source page there, and the file is completed only by pdfStamper.Close
            ' further down.
            pdfStamper = New PdfStamper(pdfReader, New FileStream( _
                outputFile, FileMode.Create))

            ' Set font to use when drawing the watermark
            ' If no font is passed in, use Helvetica
            If watermarkFont Is Nothing Then
                ' Helvetica is a standard PDF font, so NOT_EMBEDDED adds no font data to the
                ' output. CP1252 limits the characters that can be shown to that code page.
                watermarkFont = BaseFont.CreateFont( _
                    BaseFont.HELVETICA, _
                    BaseFont.CP1252, _
                    BaseFont.NOT_EMBEDDED)
            End If

            ' Set opacity of the watermark
            graphicStateWatermark = New PdfGState
            ' This one graphics state is applied to every page, so all masks and texts share the
            ' same opacity.
            graphicStateWatermark.FillOpacity = watermarkFontOpacity
            graphicStateWatermark.StrokeOpacity = watermarkFontOpacity

            ' iText numbers pages from 1, so the loop below runs from 1 to the page count.
            _NumberOfPages = pdfReader.NumberOfPages

            ReDim nPag01(_NumberOfPages)
            ReDim nPag02(_NumberOfPages)
            ' Split returns a new array for each slot and replaces whatever the arrays held
            ' before.
            nPag01 = Split(Me.pNuovaStringa01_pagine, ",")
            nPag02 = Split(Me.pNuovaStringa02_pagine, ",")
            nPag03 = Split(Me.pNuovaStringa03_pagine, ",")
            nPag04 = Split(Me.pNuovaStringa04_pagine, ",")
            nPag05 = Split(Me.pNuovaStringa05_pagine, ",")
            nPag06 = Split(Me.pNuovaStringa06_pagine, ",")
            nPag07 = Split(Me.pNuovaStringa07_pagine, ",")
            nPag08 = Split(Me.pNuovaStringa08_pagine, ",")

            For i = 1 To _NumberOfPages
                ' GetOverContent returns the layer drawn after the page's existing content, so
                ' everything added here covers the original page rather than sitting behind it.
                pdfContentByte = pdfStamper.GetOverContent(i)
                With pdfContentByte
                    ' SaveState and RestoreState keep the opacity and colors set here local to
                    ' this page's added content.
                    .SaveState()
                    .SetGState(graphicStateWatermark)

                    ' Write watermark
                    .BeginText()
                    If Me.pNuovaStringa01 <> "" Then
                        ' currPagina is a String, so the page number is compared as text in the
                        ' search below.
                        currPagina = i
                        ' IndexOf is -1 unless an entry of the page list equals currPagina, so
                        ' stato is True only when the page is listed: page 1 does not match an
                        ' entry "10".
                        stato = (Array.IndexOf(nPag01, currPagina) > -1)
                        ' A first entry of "*" stamps the slot on every page; otherwise stato must
                        ' be True. Or evaluates both sides, but stato has already been computed.
                        If nPag01(0) = "*" Or stato = True Then
                            ' When pVisualizzaStringa is "1" the masks are painted black; any
                            ' other value paints them white. The slot text drawn afterwards is
                            ' black in both cases.
                            If Me.pVisualizzaStringa = "1" Then
                                watermarkFontColor = BaseColor.BLACK
                            Else
                                watermarkFontColor = BaseColor.WHITE
                            End If
                            ' The mask is 30 copies of Chr(149) at size 52, drawn three times 5
                            ' units apart so the runs overlap into one wider band. With x=50 and
                            ' y=400 the three runs start at 50, 55 and 60.
                            Me.CopriStringa = StrDup(30, Chr(149))
                            watermarkFontSize = 52
                            .SetColorFill(watermarkFontColor)
                            .SetFontAndSize(watermarkFont, watermarkFontSize)
                            .ShowTextAligned(PdfContentByte.ALIGN_LEFT, CopriStringa, Me.pNuovaStringa01_pAsseX, Me.pNuovaStringa01_pAsseY, 0)
                            .ShowTextAligned(PdfContentByte.ALIGN_LEFT, CopriStringa, Me.pNuovaStringa01_pAsseX + 5, Me.pNuovaStringa01_pAsseY, 0)
                            .ShowTextAligned(PdfContentByte.ALIGN_LEFT, CopriStringa, Me.pNuovaStringa01_pAsseX + 10, Me.pNuovaStringa01_pAsseY, 0)
                            ' The slot text is drawn after the masks, in black at the slot's own
                            ' font size, at x+5 and y+12. That is (55, 412) for the example above.
                            ' The order matters because later drawing paints over earlier drawing.
                            watermarkFontColor = BaseColor.BLACK
                            watermarkFontSize = Me.pNuovaStringa01_font
                            .SetColorFill(watermarkFontColor)
                            .SetFontAndSize(watermarkFont, watermarkFontSize)
                            .ShowTextAligned(PdfContentByte.ALIGN_LEFT, Me.pNuovaStringa01, Me.pNuovaStringa01_pAsseX + 5, Me.pNuovaStringa01_pAsseY + 12, 0)
                        End If
                    End If
                    ' Slots 2 to 8 repeat the slot 1 pattern with their own fields and page
                    ' arrays, so any change to the drawing pattern has to be made in all eight
                    ' blocks.
                    If Me.pNuovaStringa02 <> "" Then
                        currPagina = i
                        stato = (Array.IndexOf(nPag02, currPagina) > -1)
                        If nPag02(0) = "*" Or stato = True Then
                            If Me.pVisualizzaStringa = "1" Then
                                watermarkFontColor = BaseColor.BLACK
                            Else
                                watermarkFontColor = BaseColor.WHITE
                            End If
                            Me.CopriStringa = StrDup(30, Chr(149))
                            watermarkFontSize = 52
                            .SetColorFill(watermarkFontColor)
                            .SetFontAndSize(watermarkFont, watermarkFontSize)
                            .ShowTextAligned(PdfContentByte.ALIGN_LEFT, CopriStringa, Me.pNuovaStringa02_pAsseX, Me.pNuovaStringa02_pAsseY, 0)
                            .ShowTextAligned(PdfContentByte.ALIGN_LEFT, CopriStringa, Me.pNuovaStringa02_pAsseX + 5, Me.pNuovaStringa02_pAsseY, 0)
                            .ShowTextAligned(PdfContentByte.ALIGN_LEFT, CopriStringa, Me.pNuovaStringa02_pAsseX + 10, Me.pNuovaStringa02_pAsseY, 0)
                            watermarkFontColor = BaseColor.BLACK
                            watermarkFontSize = Me.pNuovaStringa02_font
                            .SetColorFill(watermarkFontColor)
                            .SetFontAndSize(watermarkFont, watermarkFontSize)
                            .ShowTextAligned(PdfContentByte.ALIGN_LEFT, Me.pNuovaStringa02, Me.pNuovaStringa02_pAsseX + 5, Me.pNuovaStringa02_pAsseY + 12, 0)
                        End If
                    End If
                    ' Slot 3 follows the same steps, using nPag03 and the pNuovaStringa03 fields.
                    If Me.pNuovaStringa03 <> "" Then
                        currPagina = i
                        stato = (Array.IndexOf(nPag03, currPagina) > -1)
                        If nPag03(0) = "*" Or stato = True Then
                            If Me.pVisualizzaStringa = "1" Then
                                watermarkFontColor = BaseColor.BLACK
                            Else
                                watermarkFontColor = BaseColor.WHITE
                            End If
                            Me.CopriStringa = StrDup(30, Chr(149))
                            watermarkFontSize = 52
                            .SetColorFill(watermarkFontColor)
                            .SetFontAndSize(watermarkFont, watermarkFontSize)
                            .ShowTextAligned(PdfContentByte.ALIGN_LEFT, CopriStringa, Me.pNuovaStringa03_pAsseX, Me.pNuovaStringa03_pAsseY, 0)
                            .ShowTextAligned(PdfContentByte.ALIGN_LEFT, CopriStringa, Me.pNuovaStringa03_pAsseX + 5, Me.pNuovaStringa03_pAsseY, 0)
                            .ShowTextAligned(PdfContentByte.ALIGN_LEFT, CopriStringa, Me.pNuovaStringa03_pAsseX + 10, Me.pNuovaStringa03_pAsseY, 0)
                            watermarkFontColor = BaseColor.BLACK
                            watermarkFontSize = Me.pNuovaStringa03_font
                            .SetColorFill(watermarkFontColor)
                            .SetFontAndSize(watermarkFont, watermarkFontSize)
                            .ShowTextAligned(PdfContentByte.ALIGN_LEFT, Me.pNuovaStringa03, Me.pNuovaStringa03_pAsseX + 5, Me.pNuovaStringa03_pAsseY + 12, 0)
                        End If
                    End If
                    ' Slot 4 follows the same steps, using nPag04 and the pNuovaStringa04 fields.
                    If Me.pNuovaStringa04 <> "" Then
                        currPagina = i
                        stato = (Array.IndexOf(nPag04, currPagina) > -1)
                        If nPag04(0) = "*" Or stato = True Then
                            If Me.pVisualizzaStringa = "1" Then
                                watermarkFontColor = BaseColor.BLACK
                            Else
                                watermarkFontColor = BaseColor.WHITE
                            End If
                            Me.CopriStringa = StrDup(30, Chr(149))
                            watermarkFontSize = 52
                            .SetColorFill(watermarkFontColor)
                            .SetFontAndSize(watermarkFont, watermarkFontSize)
                            .ShowTextAligned(PdfContentByte.ALIGN_LEFT, CopriStringa, Me.pNuovaStringa04_pAsseX, Me.pNuovaStringa04_pAsseY, 0)
                            .ShowTextAligned(PdfContentByte.ALIGN_LEFT, CopriStringa, Me.pNuovaStringa04_pAsseX + 5, Me.pNuovaStringa04_pAsseY, 0)
                            .ShowTextAligned(PdfContentByte.ALIGN_LEFT, CopriStringa, Me.pNuovaStringa04_pAsseX + 10, Me.pNuovaStringa04_pAsseY, 0)
                            watermarkFontColor = BaseColor.BLACK
                            watermarkFontSize = Me.pNuovaStringa04_font
                            .SetColorFill(watermarkFontColor)
                            .SetFontAndSize(watermarkFont, watermarkFontSize)
                            .ShowTextAligned(PdfContentByte.ALIGN_LEFT, Me.pNuovaStringa04, Me.pNuovaStringa04_pAsseX + 5, Me.pNuovaStringa04_pAsseY + 12, 0)
                        End If
                    End If
                    ' Slot 5 follows the same steps, using nPag05 and the pNuovaStringa05 fields.
                    If Me.pNuovaStringa05 <> "" Then
                        currPagina = i
                        stato = (Array.IndexOf(nPag05, currPagina) > -1)
                        If nPag05(0) = "*" Or stato = True Then
                            If Me.pVisualizzaStringa = "1" Then
                                watermarkFontColor = BaseColor.BLACK
                            Else
                                watermarkFontColor = BaseColor.WHITE
                            End If
                            Me.CopriStringa = StrDup(30, Chr(149))
                            watermarkFontSize = 52
                            .SetColorFill(watermarkFontColor)
                            .SetFontAndSize(watermarkFont, watermarkFontSize)
                            .ShowTextAligned(PdfContentByte.ALIGN_LEFT, CopriStringa, Me.pNuovaStringa05_pAsseX, Me.pNuovaStringa05_pAsseY, 0)
                            .ShowTextAligned(PdfContentByte.ALIGN_LEFT, CopriStringa, Me.pNuovaStringa05_pAsseX + 5, Me.pNuovaStringa05_pAsseY, 0)
                            .ShowTextAligned(PdfContentByte.ALIGN_LEFT, CopriStringa, Me.pNuovaStringa05_pAsseX + 10, Me.pNuovaStringa05_pAsseY, 0)
                            watermarkFontColor = BaseColor.BLACK
                            watermarkFontSize = Me.pNuovaStringa05_font
                            .SetColorFill(watermarkFontColor)
                            .SetFontAndSize(watermarkFont, watermarkFontSize)
                            .ShowTextAligned(PdfContentByte.ALIGN_LEFT, Me.pNuovaStringa05, Me.pNuovaStringa05_pAsseX + 5, Me.pNuovaStringa05_pAsseY + 12, 0)
                        End If
                    End If
                    ' Slot 6 follows the same steps, using nPag06 and the pNuovaStringa06 fields.
                    If Me.pNuovaStringa06 <> "" Then
                        currPagina = i
                        stato = (Array.IndexOf(nPag06, currPagina) > -1)
                        If nPag06(0) = "*" Or stato = True Then
                            If Me.pVisualizzaStringa = "1" Then
                                watermarkFontColor = BaseColor.BLACK
                            Else
                                watermarkFontColor = BaseColor.WHITE
                            End If
                            Me.CopriStringa = StrDup(30, Chr(149))
                            watermarkFontSize = 52
                            .SetColorFill(watermarkFontColor)
                            .SetFontAndSize(watermarkFont, watermarkFontSize)
                            .ShowTextAligned(PdfContentByte.ALIGN_LEFT, CopriStringa, Me.pNuovaStringa06_pAsseX, Me.pNuovaStringa06_pAsseY, 0)
                            .ShowTextAligned(PdfContentByte.ALIGN_LEFT, CopriStringa, Me.pNuovaStringa06_pAsseX + 5, Me.pNuovaStringa06_pAsseY, 0)
                            .ShowTextAligned(PdfContentByte.ALIGN_LEFT, CopriStringa, Me.pNuovaStringa06_pAsseX + 10, Me.pNuovaStringa06_pAsseY, 0)
                            watermarkFontColor = BaseColor.BLACK
                            watermarkFontSize = Me.pNuovaStringa06_font
                            .SetColorFill(watermarkFontColor)
                            .SetFontAndSize(watermarkFont, watermarkFontSize)
                            .ShowTextAligned(PdfContentByte.ALIGN_LEFT, Me.pNuovaStringa06, Me.pNuovaStringa06_pAsseX + 5, Me.pNuovaStringa06_pAsseY + 12, 0)
                        End If
                    End If
                    ' Slot 7 follows the same steps, using nPag07 and the pNuovaStringa07 fields.
                    If Me.pNuovaStringa07 <> "" Then
                        currPagina = i
                        stato = (Array.IndexOf(nPag07, currPagina) > -1)
                        If nPag07(0) = "*" Or stato = True Then
                            If Me.pVisualizzaStringa = "1" Then
                                watermarkFontColor = BaseColor.BLACK
                            Else
                                watermarkFontColor = BaseColor.WHITE
                            End If
                            Me.CopriStringa = StrDup(30, Chr(149))
                            watermarkFontSize = 52
                            .SetColorFill(watermarkFontColor)
                            .SetFontAndSize(watermarkFont, watermarkFontSize)
                            .ShowTextAligned(PdfContentByte.ALIGN_LEFT, CopriStringa, Me.pNuovaStringa07_pAsseX, Me.pNuovaStringa07_pAsseY, 0)
                            .ShowTextAligned(PdfContentByte.ALIGN_LEFT, CopriStringa, Me.pNuovaStringa07_pAsseX + 5, Me.pNuovaStringa07_pAsseY, 0)
                            .ShowTextAligned(PdfContentByte.ALIGN_LEFT, CopriStringa, Me.pNuovaStringa07_pAsseX + 10, Me.pNuovaStringa07_pAsseY, 0)
                            watermarkFontColor = BaseColor.BLACK
                            watermarkFontSize = Me.pNuovaStringa07_font
                            .SetColorFill(watermarkFontColor)
                            .SetFontAndSize(watermarkFont, watermarkFontSize)
                            .ShowTextAligned(PdfContentByte.ALIGN_LEFT, Me.pNuovaStringa07, Me.pNuovaStringa07_pAsseX + 5, Me.pNuovaStringa07_pAsseY + 12, 0)
                        End If
                    End If
                    ' Slot 8 is the last optional block. The title, body and footer masks drawn
                    ' after it cover any slot text they overlap.
                    If Me.pNuovaStringa08 <> "" Then
                        currPagina = i
                        stato = (Array.IndexOf(nPag08, currPagina) > -1)
                        If nPag08(0) = "*" Or stato = True Then
                            If Me.pVisualizzaStringa = "1" Then
                                watermarkFontColor = BaseColor.BLACK
                            Else
                                watermarkFontColor = BaseColor.WHITE
                            End If
                            Me.CopriStringa = StrDup(30, Chr(149))
                            watermarkFontSize = 52
                            .SetColorFill(watermarkFontColor)
                            .SetFontAndSize(watermarkFont, watermarkFontSize)
                            .ShowTextAligned(PdfContentByte.ALIGN_LEFT, CopriStringa, Me.pNuovaStringa08_pAsseX, Me.pNuovaStringa08_pAsseY, 0)
                            .ShowTextAligned(PdfContentByte.ALIGN_LEFT, CopriStringa, Me.pNuovaStringa08_pAsseX + 5, Me.pNuovaStringa08_pAsseY, 0)
                            .ShowTextAligned(PdfContentByte.ALIGN_LEFT, CopriStringa, Me.pNuovaStringa08_pAsseX + 10, Me.pNuovaStringa08_pAsseY, 0)
                            watermarkFontColor = BaseColor.BLACK
                            watermarkFontSize = Me.pNuovaStringa08_font
                            .SetColorFill(watermarkFontColor)
                            .SetFontAndSize(watermarkFont, watermarkFontSize)
                            .ShowTextAligned(PdfContentByte.ALIGN_LEFT, Me.pNuovaStringa08, Me.pNuovaStringa08_pAsseX + 5, Me.pNuovaStringa08_pAsseY + 12, 0)
                        End If
                    End If
                    ' The title block is drawn on every page after all the slots. Its mask color
                    ' follows the same "1" rule as the slots.
                    If Me.pVisualizzaStringa = "1" Then
                        watermarkFontColor = BaseColor.BLACK
                    Else
                        watermarkFontColor = BaseColor.WHITE
                    End If
                    ' The title mask is 30 copies at size 52, the same length and size as the slot
                    ' masks.
                    Me.CopriStringa = StrDup(30, Chr(149))
                    watermarkFontSize = 52
                    .SetColorFill(watermarkFontColor)
                    .SetFontAndSize(watermarkFont, watermarkFontSize)
                    .ShowTextAligned(PdfContentByte.ALIGN_LEFT, CopriStringa, Me.pAsseXTitolo, Me.pAsseYTitolo, 0)
                    .ShowTextAligned(PdfContentByte.ALIGN_LEFT, CopriStringa, Me.pAsseXTitolo + 5, Me.pAsseYTitolo, 0)
                    .ShowTextAligned(PdfContentByte.ALIGN_LEFT, CopriStringa, Me.pAsseXTitolo + 10, Me.pAsseYTitolo, 0)

                    ' The title text is green and uses pDimensioneFontTitolo. It shows the code
                    ' and the description joined by " - ", e.g. "A1 - Widget".
                    watermarkFontColor = BaseColor.GREEN
                    watermarkFontSize = Me.pDimensioneFontTitolo
                    .SetColorFill(watermarkFontColor)
                    .SetFontAndSize(watermarkFont, watermarkFontSize)
                    .ShowTextAligned(PdfContentByte.ALIGN_LEFT, Me.pCodiceProdotto & " - " & Me.pDescrizioneProdotto, Me.pAsseXTitolo + 5, Me.pAsseYTitolo + 12, 0)

                    ' Both body blocks are drawn only on the first page. Their masks are shorter
                    ' than the title mask: 20 copies at size 42 and size 40.
                    If i = 1 Then
                        If Me.pVisualizzaStringa = "1" Then
                            watermarkFontColor = BaseColor.BLACK
                        Else
                            watermarkFontColor = BaseColor.WHITE
                        End If
                        Me.CopriStringa = StrDup(20, Chr(149))
                        watermarkFontSize = 42
                        .SetColorFill(watermarkFontColor)
                        .SetFontAndSize(watermarkFont, watermarkFontSize)
                        .ShowTextAligned(PdfContentByte.ALIGN_LEFT, CopriStringa, Me.pAsseXCorpo1, Me.pAsseYCorpo1, 0)
                        .ShowTextAligned(PdfContentByte.ALIGN_LEFT, CopriStringa, Me.pAsseXCorpo1 + 5, Me.pAsseYCorpo1, 0)
                        .ShowTextAligned(PdfContentByte.ALIGN_LEFT, CopriStringa, Me.pAsseXCorpo1 + 10, Me.pAsseYCorpo1, 0)
                        watermarkFontColor = BaseColor.BLACK
                        watermarkFontSize = Me.pDimensioneFontCorpo1
                        .SetColorFill(watermarkFontColor)
                        .SetFontAndSize(watermarkFont, watermarkFontSize)
                        ' The description is raised 10 units above the body 1 mask line, two units
                        ' less than the title offset.
                        .ShowTextAligned(PdfContentByte.ALIGN_LEFT, Me.pDescrizioneProdotto, Me.pAsseXCorpo1 + 5, Me.pAsseYCorpo1 + 10, 0)

                        ' The second body block applies the mask color rule again, because
                        ' watermarkFontColor was just set to black for the description.
                        If Me.pVisualizzaStringa = "1" Then
                            watermarkFontColor = BaseColor.BLACK
                        Else
                            watermarkFontColor = BaseColor.WHITE
                        End If
                        Me.CopriStringa = StrDup(20, Chr(149))
                        watermarkFontSize = 40
                        .SetColorFill(watermarkFontColor)
                        .SetFontAndSize(watermarkFont, watermarkFontSize)
                        .ShowTextAligned(PdfContentByte.ALIGN_LEFT, CopriStringa, Me.pAsseXCorpo2, Me.pAsseYCorpo2, 0)
                        .ShowTextAligned(PdfContentByte.ALIGN_LEFT, CopriStringa, Me.pAsseXCorpo2 + 5, Me.pAsseYCorpo2, 0)
                        .ShowTextAligned(PdfContentByte.ALIGN_LEFT, CopriStringa, Me.pAsseXCorpo2 + 10, Me.pAsseYCorpo2, 0)
                        watermarkFontColor = BaseColor.BLACK
                        watermarkFontSize = Me.pDimensioneFontCorpo2
                        .SetColorFill(watermarkFontColor)
                        .SetFontAndSize(watermarkFont, watermarkFontSize)
                        ' The product code is raised 9 units above the body 2 mask line.
                        .ShowTextAligned(PdfContentByte.ALIGN_LEFT, Me.pCodiceProdotto, Me.pAsseXCorpo2 + 5, Me.pAsseYCorpo2 + 9, 0)
                    End If

                    ' The footer is drawn on every page. It is the last element drawn, so it
                    ' covers anything else at its position.
                    If Me.pVisualizzaStringa = "1" Then
                        watermarkFontColor = BaseColor.BLACK
                    Else
                        watermarkFontColor = BaseColor.WHITE
                    End If
                    Me.CopriStringa = StrDup(20, Chr(149))
                    watermarkFontSize = 45
                    .SetColorFill(watermarkFontColor)
                    .SetFontAndSize(watermarkFont, watermarkFontSize)
                    .ShowTextAligned(PdfContentByte.ALIGN_LEFT, CopriStringa, Me.pAsseXPiede, Me.pAsseYPiede, 0)
                    .ShowTextAligned(PdfContentByte.ALIGN_LEFT, CopriStringa, Me.pAsseXPiede + 5, Me.pAsseYPiede, 0)
                    .ShowTextAligned(PdfContentByte.ALIGN_LEFT, CopriStringa, Me.pAsseXPiede + 10, Me.pAsseYPiede, 0)
                    watermarkFontColor = BaseColor.GREEN
                    watermarkFontSize = Me.pDimensioneFontPiede
                    .SetColorFill(watermarkFontColor)
                    .SetFontAndSize(watermarkFont, watermarkFontSize)
                    ' The footer shows only the product code, in green, at the footer font size.
                    .ShowTextAligned(PdfContentByte.ALIGN_LEFT, Me.pCodiceProdotto, Me.pAsseXPiede + 3, Me.pAsseYPiede + 9, 0)

                    ' EndText closes the BeginText opened for this page, and RestoreState undoes
                    ' this page's SaveState before the next page's layer is taken.
                    .EndText()
                    .RestoreState()
                End With
            Next
            ' Close the pdf file
            pdfStamper.Close()
            ' pdfStamper.Close, just above, writes and closes the output file. The reader is
            ' closed after it because the stamper reads page data from the reader while writing.
            pdfReader.Close()

            ' This line is reached only when no step threw an exception.
            retValue = True
        Catch ex As Exception
            ' Any exception, from opening the source to writing the output, is logged with its
            ' message, and the function returns False, so pElabora writes no success line.
            File_AddLog(Path_AddSlash(Application.StartupPath) & "StampaTestoSuPdfLog.txt", "TXTPDF", ex.Message, True)
        End Try

        ' The result is True only after both Close calls have succeeded.
        Return retValue
    End Function


End Class
