' Prints checks from a comma-separated command file: each line is a command name followed by its
' arguments, and the commands set fonts, positions, text and images. PrintChecks opens the file
' through the shared reader tr, positions it at the right check and calls PrintDocument.Print.
' PrintPageHandler then reads lines from that same reader until a NewPage or EndDoc line and hands
' every other line to DoLine, which draws on the page's Graphics. Flags for copies, extended stubs
' and the non-negotiable stamp are shared across these calls. PrintChecks resets them between
' prints, and SetPrinter must run again before each Print because the flags choose the printer.
' Images fetched from a web service are cached in a DataTable for the life of the instance.
Imports System
Imports System.Data
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Text
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Web.Services.Protocols
Imports System.Collections

''' <summary>
''' Drawing state for one page. PrintPageHandler replaces it at the start of every page, and a
''' picture command resets it, so fonts and positions never carry across those boundaries. CurrentX
''' and CurrentY are in the units named by ScaleMode, and GetX and GetY convert them.
''' </summary>
Public Class yCheckData
    Public FontName As String
    Public FontSize As Decimal
    Public FontStyle As FontStyle = FontStyle.Regular
    Public ScaleMode As ScaleModeEnum
    Public CurrentX As Double
    Public CurrentY As Double
End Class

''' <summary>
''' One parsed command line. Type is the first field, and Params holds the remaining fields, still
''' as strings.
''' </summary>
Public Class yCheckLine
    Public Type As String
    Public Params() As Object
End Class

Public Class talrarelPrintChecks

    ''' <summary>
    ''' Replaced with a fresh instance on every PrintPage event, so only commands read on the
    ''' current page affect it.
    ''' </summary>
    Dim myCheckData As yCheckData
    ''' <summary>
    ''' Only valid while a PrintPage event is being handled. DoLine draws on it, so DoLine must only
    ''' be called from the handler.
    ''' </summary>
    Dim g As Graphics
    ''' <summary>
    ''' A single reader shared by PrintChecks, which opens and positions it, and PrintPageHandler,
    ''' which consumes lines from the current position. ReadPaperKind also opens and closes it.
    ''' </summary>
    Dim tr As StreamReader
    Dim myNumberOfCopies As Integer
    Dim myCollate As Boolean

    ''' <summary>
    ''' Copied from the PrintChecks argument. PaintPicture2 may also rewrite its BMPLocation.
    ''' </summary>
    Dim mySettings As talrarelPrinterSettings
    Dim pdoc As PrintDocument
    ''' <summary>
    ''' True for CopiesOnly runs and from the second copy onward. Copies go to the copy printer,
    ''' skip the MICR font and replace signature images with a NON-NEGOTIABLE stamp.
    ''' </summary>
    Dim myIsCopy As Boolean

    Dim myFileName As String
    Dim myCookies As String
    Dim myYCheckURL As String
    ''' <summary>
    ''' Zero leaves the printer's default paper size. A PaperSize line in the file sets it through
    ''' ReadPaperKind, and the value then persists on this instance.
    ''' </summary>
    Dim myPaperKind As Integer = 0

    'For Extended Stub chase
    Private myIsExtendedStub As Boolean = False
    ''' <summary>
    ''' Keeps the NonNegotiable command from stamping a copy that already got the stamp in place of
    ''' a signature. It is reset before each Print.
    ''' </summary>
    Private myIsNonNegotiablePrinted As Boolean = False

    ''' <summary>
    ''' Maps an image file name to the bytes returned by the service. Its rows persist across
    ''' PrintChecks calls on the same instance, so each name is fetched at most once while its
    ''' cached bytes are non-empty.
    ''' </summary>
    Private dtImage As New DataTable

    ''' <summary>
    ''' Chooses the printer from the current flags. A source is applied only when its SourceName
    ''' matches the setting exactly, and with no match the printer's default source is kept. Callers
    ''' run this before every Print because myIsCopy and myIsExtendedStub change between prints.
    ''' </summary>
    Private Sub SetPrinter()

        'Set Printer and paper bin
        Dim i As Integer
        Dim j As Integer

        ' The second pass of an extended stub is also sent to the copy printer, even for an
        ' original.
        If myIsCopy Or myIsExtendedStub Then
            pdoc.PrinterSettings.PrinterName = mySettings.CopyPrinter

            For i = 0 To pdoc.PrinterSettings.PaperSources.Count - 1
                If pdoc.PrinterSettings.PaperSources.Item(i).SourceName = mySettings.CopyPaperSource Then
                    pdoc.DefaultPageSettings.PaperSource = pdoc.PrinterSettings.PaperSources.Item(i)
                    Exit For
                End If
            Next

        Else
            pdoc.PrinterSettings.PrinterName = mySettings.CheckPrinter

            For i = 0 To pdoc.PrinterSettings.PaperSources.Count - 1
                If pdoc.PrinterSettings.PaperSources.Item(i).SourceName = mySettings.CheckPaperSource Then
                    pdoc.DefaultPageSettings.PaperSource = pdoc.PrinterSettings.PaperSources.Item(i)
                    Exit For
                End If
            Next


        End If

        ' The number is compared with the PaperSizes entries' Kind. If no entry matches, the
        ' default size stays.
        If myPaperKind > 0 Then
            For j = 0 To pdoc.PrinterSettings.PaperSizes.Count - 1
                If pdoc.PrinterSettings.PaperSizes.Item(j).Kind = myPaperKind Then
                    pdoc.DefaultPageSettings.PaperSize = pdoc.PrinterSettings.PaperSizes.Item(j)
                    Exit For
                End If
            Next
        End If


    End Sub

    ''' <summary>
    ''' Scans from the top and stops at the first line whose first field is PaperSize. CInt throws
    ''' on a non-numeric second field. With no such line, myPaperKind keeps its previous value. An
    ''' empty line parses to one empty field, so indexing fields(0) is valid.
    ''' </summary>
    Private Sub ReadPaperKind(ByVal fileName As String)
        tr = New StreamReader(fileName, System.Text.Encoding.Default)
        Dim s As String

        While tr.Peek <> -1
            s = tr.ReadLine
            Dim fields As String() = ParseCSVLine(s)

            If fields(0) = "PaperSize" Then
                myPaperKind = CInt(fields(1))
                Exit While
            End If

        End While

        tr.Close()


    End Sub

    Private Sub SetImageTable()
        ' A later PrintChecks on the same instance keeps the columns and the cached images.
        If dtImage.Columns.Count > 0 Then Exit Sub
        dtImage.Columns.Add("filename", GetType(String))
        dtImage.Columns.Add("bImage", GetType(Object))
    End Sub
    '
    'PrintChecks
    'The main print check method.  This prints the check.  It can also collate checks
    'Copy printer and settings preempt regular checks - a copy will print for every check or extended stub if it exists
    Public Sub PrintChecks(ByVal settings As talrarelPrinterSettings, ByVal fileName As String, ByVal cookies As String, ByVal yCheckURL As String)
        ' Counts EndDoc lines skipped while positioning the reader for the collated path.
        Dim endDocCount As Integer = 0
        Dim i As Integer, j As Integer
        Dim s As String
        Dim fields() As String
        Dim chkCount As Integer

        ' A fresh document on each call. The PrintPage handler is attached and detached around the
        ' prints below so that only one subscription exists during each Print.
        pdoc = New PrintDocument

        mySettings = settings
        myFileName = fileName
        myCookies = cookies
        myYCheckURL = yCheckURL

        If settings.CopiesOnly Then
            myIsCopy = True
        Else
            myIsCopy = False
        End If

        ' The paper kind must be known before SetPrinter, which applies it.
        ReadPaperKind(myFileName)
        SetPrinter()
        SetImageTable()


        ' Collation only applies to more than one copy. A single copy takes the other branch even
        ' when Collate is set, but the handler still ends each job at EndDoc because it checks
        ' Collate alone.
        If settings.Collate And mySettings.NumberOfCopies > 1 Then

            'Try to figure out the check count
            tr = New StreamReader(myFileName, System.Text.Encoding.Default)
            ' One EndDoc marks the end of one check. For example, a file with three EndDoc lines
            ' gives chkCount 3.
            While tr.Peek <> -1
                s = tr.ReadLine
                fields = ParseCSVLine(s)

                If fields(0) = "EndDoc" Then chkCount = chkCount + 1
            End While
            tr.Close()

            ' Check by check, every copy of a check is printed before the next check. With 2
            ' copies and 3 checks the order is check 1 original, check 1 copy, check 2 original,
            ' and so on.
            For i = 0 To chkCount - 1
                ' Reset per check, because the copy loop below turns it on from j = 1.
                myIsCopy = settings.CopiesOnly


                For j = 0 To mySettings.NumberOfCopies - 1

                    'Set the reader back to zero for this positioning
                    tr = New StreamReader(myFileName, System.Text.Encoding.Default)

                    'Position the reader
                    endDocCount = 0
                    ' Skips i checks. For i = 2 the loop reads through two EndDoc lines and leaves
                    ' the reader on the first line of the third check. The test comes before the
                    ' read, so i = 0 reads nothing.
                    While tr.Peek <> -1
                        If endDocCount = i Then Exit While
                        s = tr.ReadLine
                        fields = ParseCSVLine(s)
                        If fields(0) = "EndDoc" Then endDocCount = endDocCount + 1
                    End While

                    ' Per-print flags. The handler sets myIsExtendedStub when it meets a NewPage
                    ' inside a check.
                    myIsExtendedStub = False
                    myIsNonNegotiablePrinted = False

                    'Collate for multiples
                    If j = 1 Then myIsCopy = True
                    AddHandler pdoc.PrintPage, AddressOf PrintPageHandler

                    SetPrinter()
                    pdoc.Print()

                    'Do two prints for extended stub
                    If myIsExtendedStub Then
                        SetPrinter()
                        pdoc.Print()

                    End If

                    RemoveHandler pdoc.PrintPage, AddressOf PrintPageHandler
                    tr.Close()
                Next

            Next


        Else
            ' Each copy re-reads the whole file. Print is called repeatedly while lines remain,
            ' because the handler ends a job at an extended stub break or at EndDoc when
            ' collating.
            AddHandler pdoc.PrintPage, AddressOf PrintPageHandler
            For j = 0 To settings.NumberOfCopies - 1
                tr = New StreamReader(myFileName, System.Text.Encoding.Default)

                While tr.Peek <> -1
                    myIsNonNegotiablePrinted = False
                    ' From the second pass on, everything prints as a copy.
                    If j = 1 Then myIsCopy = True
                    SetPrinter()
                    pdoc.Print()
                End While
                tr.Close()
            Next
            RemoveHandler pdoc.PrintPage, AddressOf PrintPageHandler
        End If

    End Sub

    ''' <summary>
    ''' Handles one page: it reads and draws lines until a page-control line or the end of the file,
    ''' then sets HasMorePages. Returning False ends the current Print call, and the caller decides
    ''' whether to start another.
    ''' </summary>
    Private Sub PrintPageHandler(ByVal sender As Object, ByVal args As PrintPageEventArgs)
        Dim s As String
        Dim fields() As String
        Dim yLine As yCheckLine

        g = args.Graphics
        myCheckData = New yCheckData

        While True

            s = tr.ReadLine
            If s Is Nothing Then Exit While
            ' NoTrim keeps leading and trailing spaces in Print text.
            fields = ParseCSVLine(s, True)
            yLine = New yCheckLine
            yLine.Type = fields(0)
            ' A line with only a command name gives ReDim Params(-1), an empty array.
            ReDim yLine.Params(fields.Length - 2)
            Dim i As Integer
            For i = 1 To fields.Length - 1
                yLine.Params(i - 1) = fields(i)
            Next

            'Collate page control first
            If yLine.Type = "NewPage" Or yLine.Type = "EndDoc" Then
                'If we have an endDoc and are collating, just blow out
                If yLine.Type = "EndDoc" And mySettings.Collate = True Then
                    args.HasMorePages = False
                    Exit Sub
                End If
                ' The page-control line is the last line of the file, so the job ends here.
                If tr.Peek = -1 Then
                    args.HasMorePages = False

                    'Reset this for next checks
                    If myIsExtendedStub Then
                        myIsExtendedStub = False
                        Exit Sub
                    End If
                Else

                    'Signal ExtendedStub flag for 2pr chase
                    If yLine.Type = "NewPage" And myIsExtendedStub = False Then
                        args.HasMorePages = False
                        myIsExtendedStub = True
                        Exit Sub
                    End If

                    'Signal Continuing ExtendedStub chase
                    If yLine.Type = "NewPage" And myIsExtendedStub = True Then
                        args.HasMorePages = True
                        Exit Sub
                    End If
                    'Signal re-set for ExtendedStub for next check
                    If yLine.Type = "EndDoc" And myIsExtendedStub = True Then
                        args.HasMorePages = False
                        myIsExtendedStub = False
                        Exit Sub
                    End If


                    ' For example, an EndDoc between checks when not collating and outside a stub:
                    ' the next check continues in the same job on a new page.
                    args.HasMorePages = True
                End If
                Exit Sub
            End If
            ' Any other command is drawn immediately on the current page.
            DoLine(yLine)

        End While


    End Sub

    ''' <summary>
    ''' Interprets one command against myCheckData and g. There is no Case Else, so unknown types
    ''' are ignored, and the empty cases at the end accept their types without effect.
    ''' </summary>
    Private Sub DoLine(ByVal yCheckLine As yCheckLine)

        Select Case yCheckLine.Type
            Case "FontName"
                ' Resetting the style means FontBold and the other style commands must come after
                ' FontName to take effect.
                myCheckData.FontName = CType(yCheckLine.Params(0), String)
                myCheckData.FontStyle = FontStyle.Regular
            Case "FontSize"
                myCheckData.FontSize = CType(yCheckLine.Params(0), Decimal)
            Case "FontBold"
                ' -1 is the VB True value. For any other value, Xor clears the style only when
                ' it is already set.
                If CType(yCheckLine.Params(0), Integer) = -1 Then
                    myCheckData.FontStyle = myCheckData.FontStyle Or FontStyle.Bold
                Else
                    If (myCheckData.FontStyle And FontStyle.Bold) = FontStyle.Bold Then
                        myCheckData.FontStyle = myCheckData.FontStyle Xor FontStyle.Bold
                    End If
                End If
            Case "FontItalic"
                If CType(yCheckLine.Params(0), Integer) = -1 Then
                    myCheckData.FontStyle = myCheckData.FontStyle Or FontStyle.Italic
                Else
                    If (myCheckData.FontStyle And FontStyle.Italic) = FontStyle.Italic Then
                        myCheckData.FontStyle = myCheckData.FontStyle Xor FontStyle.Italic
                    End If
                End If
            Case "FontUnderline"
                If CType(yCheckLine.Params(0), Integer) = -1 Then
                    myCheckData.FontStyle = myCheckData.FontStyle Or FontStyle.Underline
                Else
                    If (myCheckData.FontStyle And FontStyle.Underline) = FontStyle.Underline Then
                        myCheckData.FontStyle = myCheckData.FontStyle Xor FontStyle.Underline
                    End If
                End If
            Case "FontStrikethru"
                If CType(yCheckLine.Params(0), Integer) = -1 Then
                    myCheckData.FontStyle = myCheckData.FontStyle Or FontStyle.Strikeout
                Else
                    If (myCheckData.FontStyle And FontStyle.Strikeout) = FontStyle.Strikeout Then
                        myCheckData.FontStyle = myCheckData.FontStyle Xor FontStyle.Strikeout
                    End If
                End If
            Case "ScaleMode"
                ' Only Twips and Points are recognized. Any other value leaves the previous mode,
                ' and GetX and GetY return 0 for a mode that is neither.
                Select Case CInt(yCheckLine.Params(0))
                    Case ScaleModeEnum.Twips
                        myCheckData.ScaleMode = ScaleModeEnum.Twips
                    Case ScaleModeEnum.Points
                        myCheckData.ScaleMode = ScaleModeEnum.Points
                End Select
            Case "PaperSize"
                ' Already applied before printing by ReadPaperKind and SetPrinter.
                Exit Sub
            Case "CurrentX"
                ' Positions stay in ScaleMode units until GetX or GetY converts them.
                myCheckData.CurrentX = Convert.ToSingle(yCheckLine.Params(0))
            Case "CurrentY"
                myCheckData.CurrentY = Convert.ToSingle(yCheckLine.Params(0))
            Case "Print", "Print2"
                'We don't print MICR on Copies. System sometimes prints our validate over it and that looks bad.
                'Note: Use custom method in printerSvc to print MICR on copies
                If myIsCopy = True And myCheckData.FontName = "AdvMICR" Then Exit Sub
                ' A font is built for each text command from the current state and disposed after
                ' drawing.
                Dim f As New Font(myCheckData.FontName, Convert.ToSingle(myCheckData.FontSize), myCheckData.FontStyle)

                Dim s As String = CType(yCheckLine.Params(0), String)
                ' The coordinates are in hundredths of an inch, converted by GetX and GetY.
                g.DrawString(s, f, Brushes.Black, GetX(), GetY())
                f.Dispose()
            Case "PrintR"
                If myIsCopy = True And myCheckData.FontName = "AdvMICR" Then Exit Sub

                Dim f As New Font(myCheckData.FontName, Convert.ToSingle(myCheckData.FontSize), myCheckData.FontStyle)

                Dim s As String = CType(yCheckLine.Params(0), String)

                ' Right-aligned text. The rectangle's right edge is 90 + GetX and its bottom edge
                ' is 10 + GetY, and Far alignment on both axes ends the text at that corner. For
                ' example, CurrentX 7200 twips gives GetX 500, so the right edge is 590.
                Dim rect As New Rectangle(10, 10, 80 + CInt(GetX), CInt(GetY))
                ' NoClip: Mono's printer Graphics draws nothing for far-aligned text that is clipped.
                Dim sf As New StringFormat(StringFormatFlags.NoClip)
                sf.Alignment = StringAlignment.Far
                sf.LineAlignment = StringAlignment.Far
                g.DrawString(s, f, Brushes.Black, rect, sf)
                sf.Dispose()
                f.Dispose()

            Case "PaintPicture"

                'Possible new URL design - can pass in a filename to a certain web dir for the CaldanexServices to call as an .aspx extension
                'and have a response stream that contains an image
                Dim fileName As String = CType(yCheckLine.Params(0), String)
                ' Upper-casing makes the SIG and extension tests below case-insensitive.
                fileName = fileName.ToUpper.Trim
                ' Saved because the whole drawing state is replaced after the picture.
                Dim tmpScaleMode As ScaleModeEnum = myCheckData.ScaleMode
                ' The picture's own arguments overwrite the current position.
                myCheckData.CurrentX = Convert.ToSingle(yCheckLine.Params(1))
                myCheckData.CurrentY = Convert.ToSingle(yCheckLine.Params(2))
                Dim bIsSignature As Boolean

                ' A signature is a name containing SIG that ends in one of the listed image
                ' extensions. Other extensions are drawn as ordinary images.
                If fileName.Contains("SIG") Then
                    If fileName.EndsWith(".BMP") Or fileName.EndsWith(".JPG") Or fileName.EndsWith(".JPEG") Or fileName.EndsWith(".TIF") Or fileName.EndsWith(".GIF") Then bIsSignature = True

                End If

                ' On copies, the signature is replaced by a stamp at the picture's position, and
                ' the flag stops a later NonNegotiable command from stamping again.
                If bIsSignature = True And myIsCopy = True Then
                    Dim f As New Font("Arial", 14, FontStyle.Regular)
                    Dim s As String = "NON-NEGOTIABLE"
                    myIsNonNegotiablePrinted = True

                    g.DrawString(s, f, Brushes.Black, GetX(), GetY())
                Else
                    ' Without a service URL, non-signature pictures are skipped.
                    If myYCheckURL IsNot Nothing Then

                        'Get Filename from FilePath
                        Dim oFi As New System.IO.FileInfo(fileName)
                        Dim yCheckSvc As New Svc.GLyCheckUtils
                        yCheckSvc.Url = myYCheckURL

                        Dim bImage As Byte() = Nothing
                        Dim oRow As DataRow
                        ' Single quotes are doubled for the filter expression. For example,
                        ' O'NEIL.BMP becomes 'O''NEIL.BMP'.
                        Dim dRows As DataRow() = dtImage.Select(" filename = '" & oFi.Name.Replace("'", "''") & "'")

                        For Each oRow In dRows
                            If Not IsDBNull(oRow("bImage")) Then
                                bImage = CType(oRow("bImage"), Byte())
                                Exit For
                            End If
                        Next

                        ' On a cache miss or a cached empty entry, the service is called and a new
                        ' row is appended.
                        If (bImage Is Nothing OrElse bImage.Length = 0) Then
                            bImage = yCheckSvc.CheckImage(myCookies, oFi.Name)

                            Dim r As DataRow = dtImage.NewRow()
                            r("filename") = oFi.Name
                            r("bImage") = bImage
                            dtImage.Rows.Add(r)
                        End If


                        If bImage IsNot Nothing Then
                            Dim ms As New MemoryStream
                            ms.Write(bImage, 0, bImage.Length)

                            Dim img As Image = Image.FromStream(ms)

                            ' Dividing by 6.25 renders 625 image pixels per inch at hundredths of
                            ' an inch. For example, a 625-pixel-wide image draws 100 units, one
                            ' inch, wide.
                            g.DrawImage(img, GetX(), GetY(), Convert.ToSingle(img.Width / 6.25), Convert.ToSingle(img.Height / 6.25))
                            img.Dispose()
                            ms.Dispose()
                        End If
                    End If
                End If
                ' The font name, size, style and position are all cleared, so text after a picture
                ' must set its font again. Only the scale mode survives.
                myCheckData = New yCheckData
                myCheckData.ScaleMode = tmpScaleMode


            Case "PaintPicture2"

                Dim fileName As String = CType(yCheckLine.Params(0), String)
                fileName = fileName.ToUpper.Trim
                Dim tmpScaleMode As ScaleModeEnum = myCheckData.ScaleMode
                myCheckData.CurrentX = Convert.ToSingle(yCheckLine.Params(1))
                myCheckData.CurrentY = Convert.ToSingle(yCheckLine.Params(2))

                Dim bIsSignature As Boolean

                If fileName.Contains("SIG") Then
                    If fileName.EndsWith(".BMP") Or fileName.EndsWith(".JPG") Or fileName.EndsWith(".JPEG") Or fileName.EndsWith(".TIF") Or fileName.EndsWith(".GIF") Then bIsSignature = True

                End If

                If bIsSignature = True And myIsCopy = True Then
                    Dim f As New Font("Arial", 14, FontStyle.Regular)
                    Dim s As String = "NON-NEGOTIABLE"
                    myIsNonNegotiablePrinted = True

                    g.DrawString(s, f, Brushes.Black, GetX(), GetY())
                Else

                    'Logo location isn't mandatory
                    If mySettings.BMPLocation Is Nothing OrElse mySettings.BMPLocation.Trim = "" Then mySettings.BMPLocation = "C:\Program Files\Caldanex Systems\yCheck"
                    ' A trailing backslash is stripped so the join below does not produce a
                    ' doubled separator.
                    If Strings.Right(mySettings.BMPLocation, 1) = "\" Then mySettings.BMPLocation = Strings.Left(mySettings.BMPLocation, Len(mySettings.BMPLocation) - 1)

                    ' The argument may contain a sub-path. For example, IMG\LOGO.BMP is tried as
                    ' BMPLocation\IMG\LOGO.BMP first and then as BMPLocation\LOGO.BMP.
                    fileName = mySettings.BMPLocation & "\" & CType(yCheckLine.Params(0), String).ToUpper.Trim


                    If Not System.IO.File.Exists(fileName) Then
                        fileName = mySettings.BMPLocation & "\" & System.IO.Path.GetFileName(fileName)
                        If Not System.IO.File.Exists(fileName) Then
                            ' This early exit skips the state reset below, so the position set
                            ' from this command's arguments stays in effect for following lines.
                            ShowUserError("Image file missing!(" & fileName & ")")
                            Exit Sub
                        End If
                    End If

                    ' Read through a FileStream: GDI+ itself can't open a path joined with "\" under Mono.
                    Dim img As Image = Image.FromStream(New FileStream(fileName, FileMode.Open, FileAccess.Read))
                    g.DrawImage(img, GetX(), GetY(), Convert.ToSingle(img.Width / 6.25), Convert.ToSingle(img.Height / 6.25))
                End If
                myCheckData = New yCheckData
                myCheckData.ScaleMode = tmpScaleMode


            Case "NonNegotiable"
                ' Stamps only copies, and only once per print pass, because the flag is reset
                ' before each Print.
                If myIsCopy = True And myIsNonNegotiablePrinted = False Then
                    Dim f As New Font("Arial", 14, FontStyle.Regular)
                    Dim s As String = CType(yCheckLine.Params(0), String)
                    g.DrawString(s, f, Brushes.Black, GetX(), GetY())
                    myIsNonNegotiablePrinted = True
                End If
            ' These commands are accepted and have no effect.
            Case "Orientation" 'Not required until we start doing voids
            Case "ForeColor " 'Not required until we go to color printing
            Case "Line"
            Case "Line2"
            Case "Line3"
            Case "Line4"
            Case "Line5"
            Case "Line6"
            Case "DrawStyle"
            Case "FillStyle"
            Case "FillColor"
            Case "DrawMode"
            Case "DrawWidth"
            Case "PaperBin"
            Case "AuditInfo"


        End Select

    End Sub

    ''' <summary>
    ''' Converts CurrentX to hundredths of an inch. For example, 1440 twips gives 100 and 36 points
    ''' gives 50.
    ''' </summary>
    Private Function GetX() As Single

        Select Case myCheckData.ScaleMode
            Case ScaleModeEnum.Points
                Return Convert.ToSingle((myCheckData.CurrentX / 72 * 100))
            Case ScaleModeEnum.Twips
                Return Convert.ToSingle((myCheckData.CurrentX / 1440 * 100))
        End Select

        Return 0

    End Function

    ''' <summary>
    ''' Same conversion as GetX, applied to CurrentY.
    ''' </summary>
    Private Function GetY() As Single

        Select Case myCheckData.ScaleMode
            Case ScaleModeEnum.Points
                Return Convert.ToSingle((myCheckData.CurrentY / 72 * 100))
            Case ScaleModeEnum.Twips
                Return Convert.ToSingle((myCheckData.CurrentY / 1440 * 100))
        End Select

        Return 0

    End Function
    '

    Public Function ParseCSVLine(ByVal CsvLine As String, Optional ByVal NoTrim As Boolean = False) As String()
        ' create the regex to parse the string:
        Dim pattern As String = ",(?=([^\" & Chr(34) & "]*" & Chr(34) & "[^" & Chr(34) & "]*" & Chr(34) & ")*(?![^" & Chr(34) & "]*" & Chr(34) & "))"
        ' Splits on commas that are followed by an even number of double quotes up to the end of
        ' the line, which means commas outside quoted sections. For example, a,"b,c",d yields a,
        ' then b,c, then d.
        Dim regex As Regex = New Regex(pattern)
        Dim match As Match

        ' use the Regex.Matches function to create an ArrayList of parsed values:
        Dim arry As ArrayList = New ArrayList()
        Dim value As String
        Dim iFirst As Integer
        For Each match In regex.Matches(CsvLine)
            ' Each field is the text between the previous separator comma and this one. iFirst
            ' starts at zero.
            value = CsvLine.Substring(iFirst, match.Index - iFirst)
            value = UnquoteCsvValue(value)
            If NoTrim Then
                arry.Add(value)
            Else
                arry.Add(value.Trim)
            End If
            ' Moves past the comma itself.
            iFirst = match.Index + 1
        Next

        ' get the last field (as the regex ignores it)
        value = CsvLine.Substring(iFirst, CsvLine.Length - iFirst)
        value = UnquoteCsvValue(value)
        If NoTrim Then
            arry.Add(value)
        Else
            arry.Add(value.Trim)
        End If
        'now return the string array:
        Return arry.ToArray(GetType(System.String))

    End Function

    ''' <summary>
    ''' Turns doubled quotes into literal quotes and drops single quotes. For example, "He said
    ''' ""hi""" becomes He said "hi".
    ''' </summary>
    Private Function UnquoteCsvValue(ByVal s As String) As String
        ' A field that is only two quotes is empty. Without this check the replacements below
        ' would turn it into a single quote character.
        If s = """""" Then s = ""

        s = s.Replace("""""", "<doubleQ>") ' strip out any doubleQuotes
        s = s.Replace("""", "") ' remove remaining quotes; Not sure whether this is valid
        s = s.Replace("<doubleQ>", """") ' put the quotes back in:
        Return s

    End Function

    ''' <summary>
    ''' Shows a modal critical message box, which blocks printing until it is dismissed.
    ''' </summary>
    Private Sub ShowUserError(ByVal Message As String)

        MsgBox(Message, vbCritical)
    End Sub
End Class
