''' <summary>
''' Tests that write small DNT files under the temp folder, load them through DntData and draw them
''' through clsImgDatas. They check the sizes derived from the header, the paper naming, the pixel
''' colours of strokes and fields, the photo layout, saving and error logging. WriteDnt builds each
''' file and LoadPage loads the shared Strokes page. Pixel and Photo read and make bitmaps for the
''' colour checks. The tests share gobjLogging, and one test changes its LogFileName for good.
''' Another writes into the ImgTmp folder under My Pictures.
''' </summary>
Public Class DntFileLibTests
    ''' <summary>
    ''' At 0.0127 mm a pen unit, 23386 gives 297.0022, so CInt gives 297. 16535 gives 209.9945, so
    ''' CInt gives 210. That is A4 landscape with a 2970 by 2100 bitmap.
    ''' </summary>
    Private Const A4W As Integer = 23386
    Private Const A4H As Integer = 16535

    ' Black, blue and red strokes from x 127 to 635 at y 254, 508 and 762 on the bitmap, each
    ' after a pen lift.
    Private Shared ReadOnly Strokes As Single(,) = {
        {1000, 2000, 1}, {5000, 2000, 1}, {0, 0, 0},
        {1000, 4000, 2}, {5000, 4000, 2}, {0, 0, 0},
        {1000, 6000, 3}, {5000, 6000, 3}}

    ''' <summary>
    ''' A fresh GUID name means the file never exists until written, so an unwritten path serves as
    ''' a missing file, and with an empty extension as a missing folder.
    ''' </summary>
    Private Shared Function TempPath(ByVal strExt As String) As String
        Return Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & strExt)
    End Function

    ''' <summary>
    ''' Writes a DNT file: the eleven header integers, with PageW and PageH seventh and eighth,
    ''' then PenX, PenY and PenColor for each point.
    ''' </summary>
    Private Shared Function WriteDnt(ByVal intPageW As Integer, ByVal intPageH As Integer, ByVal sngPoints As Single(,)) As String
        Dim strFile As String = TempPath(".dnt")
        Using objWriter As New BinaryWriter(File.Create(strFile))
            ' Only the seventh and eighth values, PageW and PageH, affect what LoadDntDataFile
            ' sets; the other nine are read and dropped.
            For Each intValue As Integer In {1, 2, 3, 4, 5, 600, intPageW, intPageH, 9, 10, 11}
                objWriter.Write(intValue)
            Next
            For intI As Integer = 0 To sngPoints.GetLength(0) - 1
                objWriter.Write(sngPoints(intI, 0))
                objWriter.Write(sngPoints(intI, 1))
                ' The colour is written as Int32 after the floats, matching the 12-byte record
                ' that the loader reads with ReadSingle, ReadSingle, ReadInt32.
                objWriter.Write(CInt(sngPoints(intI, 2)))
            Next
        End Using
        Return strFile
    End Function

    ''' <summary>
    ''' The load's return value is ignored; tests that need the point count call LoadDntDataFile
    ''' themselves.
    ''' </summary>
    Private Shared Function LoadPage(Optional ByVal intPageW As Integer = A4W, Optional ByVal intPageH As Integer = A4H) As DntData
        Dim objDnt As New DntData
        objDnt.LoadDntDataFile(WriteDnt(intPageW, intPageH, Strokes), False, 0)
        Return objDnt
    End Function

    Private Shared Function Pixel(ByVal objImgs As clsImgDatas, ByVal intX As Integer, ByVal intY As Integer) As Integer
        ' Comparing ToArgb integers avoids Color equality, which tells a named colour from the
        ' same ARGB read back from a bitmap.
        Return objImgs.BmpObject.GetPixel(intX, intY).ToArgb()
    End Function

    Private Shared Function Photo(ByVal objColor As Color) As Image
        ' The 4:3 size matters: the photo layout tests derive their expected boxes from it.
        Dim objBmp As New Bitmap(400, 300)
        Using g As Graphics = Graphics.FromImage(objBmp)
            g.Clear(objColor)
        End Using
        Return objBmp
    End Function

    <Fact>
    Public Sub DntDataItemsFollowKeyAndPositionRules()
        Dim objItems As New clsDntDataItems
        objItems.Add().PenX = 1
        objItems.Add("b").PenX = 2
        objItems.Add("c").PenX = 3
        ' A duplicate key throws ArgumentException, and the first "b" keeps its value.
        Assert.Throws(Of ArgumentException)(Sub() objItems.Add("b"))
        Assert.Equal(2.0F, objItems("b").PenX)
        ' Positions start at 1, so position 3 is the "c" item.
        Assert.Equal(3.0F, objItems(3).PenX)
        Assert.ThrowsAny(Of Exception)(Function() objItems("x"))
        Assert.ThrowsAny(Of Exception)(Function() objItems(4))
        ' Removing position 1 shifts the rest down, so "b" becomes position 1.
        objItems.Remove(1)
        Assert.Equal(2.0F, objItems(1).PenX)
        Assert.Equal({2.0F, 3.0F}, objItems.Cast(Of clsDntDataItem).Select(Function(o) o.PenX))
    End Sub

    <Fact>
    Public Sub DntEachDataItemsFollowTheSameKeyRules()
        Dim objItems As New clsDntEachDataItems
        objItems.Add().PenX = 1
        objItems.Add("k").PenX = 2
        Assert.Throws(Of ArgumentException)(Sub() objItems.Add("k"))
        ' Removing by key leaves only the unkeyed item, now at position 1.
        objItems.Remove("k")
        Assert.Equal(1, objItems.Count)
        Assert.Equal(1.0F, objItems(1).PenX)
    End Sub

    <Fact>
    Public Sub LoadDntDataFileReadsHeaderAndPoints()
        Dim strFile As String = WriteDnt(A4W, A4H, Strokes)
        Dim objDnt As New DntData
        Assert.Equal(enmPaperSize.enmNon, objDnt.PPSize)

        ' Eight records are read, including the two pen lifts, since every full 12-byte record
        ' counts.
        Assert.Equal(8L, objDnt.LoadDntDataFile(strFile, False, 0))
        Assert.Equal(strFile, objDnt.DntFileName)
        ' Example: PaperW is 297, so DispWidth is 2970; PaperH is 210, so DispHight is 2100.
        Assert.Equal({A4W, A4H, 297, 210, 2970, 2100}, {objDnt.DntW, objDnt.DntH, objDnt.PaperW, objDnt.PaperH, objDnt.DispWidth, objDnt.DispHight})
        Assert.Equal(enmPaper.enmHol, objDnt.PPDir)
        Assert.True(objDnt.PaperDirection)
        Assert.Equal(enmPaperSize.enmA4, objDnt.PPSize)
        Assert.Equal(enmPaperSize.enmA4, objDnt.PaperSize)
        Dim objLast As clsDntDataItem = objDnt.DntDataItems(8)
        Assert.Equal({5000.0F, 6000.0F, 3.0F}, {objLast.PenX, objLast.PenY, CSng(objLast.PenColor)})
        ' The third record is the first pen lift, with colour 0.
        Assert.Equal(0, objDnt.DntDataItems(3).PenColor)

        ' A new load replaces the points: a limit stops after that many, and header only reads none.
        Assert.Equal(2L, objDnt.LoadDntDataFile(strFile, False, 2))
        Assert.Equal(2, objDnt.DntDataItems.Count)
        ' A header-only load still clears the points and recomputes the page fields, so PaperW
        ' stays 297 while Count drops to 0.
        Assert.Equal(0L, objDnt.LoadDntDataFile(strFile, True, 0))
        Assert.Equal(0, objDnt.DntDataItems.Count)
        Assert.Equal(297, objDnt.PaperW)

        ' A missing file throws inside the Try, so the load returns -1.
        Assert.Equal(-1L, New DntData().LoadDntDataFile(TempPath(".dnt"), False, 0))
    End Sub

    ''' <summary>
    ''' A5 works out as 11654 to 148 and 16535 to 210, giving "210x148", and portrait because 148 is
    ''' not above 210. B5 gives 257 by 182, landscape. B4 gives 257 by 364. A square of 10000 gives
    ''' 127 by 127, which matches no size, and is enmVer because width is not greater than height.
    ''' </summary>
    <Theory>
    <InlineData(11654, 16535, enmPaperSize.enmA5, enmPaper.enmVer)>
    <InlineData(20236, 14331, enmPaperSize.enmB5, enmPaper.enmHol)>
    <InlineData(20236, 28661, enmPaperSize.enmB4, enmPaper.enmVer)>
    <InlineData(10000, 10000, enmPaperSize.enmFree, enmPaper.enmVer)>
    Public Sub LoadDntDataFileNamesThePaper(ByVal intPageW As Integer, ByVal intPageH As Integer, ByVal intSize As enmPaperSize, ByVal intDir As enmPaper)
        Dim objDnt As DntData = LoadPage(intPageW, intPageH)
        Assert.Equal(intSize, objDnt.PPSize)
        Assert.Equal(intDir, objDnt.PPDir)
        Assert.Equal(intDir = enmPaper.enmHol, objDnt.PaperDirection)
    End Sub

    ''' <summary>
    ''' The A5 case at ratio 50 expects 74 by 105, half of its 148 by 210 millimetres.
    ''' </summary>
    <Theory>
    <InlineData(A4W, A4H, 100, 291, 206)>
    <InlineData(11654, 16535, 50, 74, 105)>
    Public Sub ScaleModeSizesThePicture(ByVal intPageW As Integer, ByVal intPageH As Integer, ByVal lngRatio As Long, ByVal intW As Integer, ByVal intH As Integer)
        Dim objDnt As DntData = LoadPage(intPageW, intPageH)
        Dim objImgs As New clsImgDatas
        objImgs.sbChangeScaleMode(objDnt, lngRatio)
        Assert.Equal({intW, intH}, {objImgs.PicWidth, objImgs.PicHeight})
    End Sub

    <Fact>
    Public Sub DrawImageDrawsStrokesInPenColoursOverWhite()
        Dim objImgs As New clsImgDatas
        With objImgs.HccDataSelects.Add()
            .DataFlag = 1
            .DTop = 100 : .DLeft = 100 : .DWidth = 20 : .DHight = 20
        End With
        ' At ratio 100 a pen unit maps to 0.127 pixel, so x 1000 to 5000 becomes 127 to 635 and y
        ' 2000 becomes 254.
        objImgs.fnDrawImage(LoadPage(), 100)
        Assert.Equal(New Size(2970, 2100), objImgs.BmpObject.Size)
        ' x 381 is the midpoint of 127 and 635, on each stroke.
        Assert.Equal(Color.Black.ToArgb(), Pixel(objImgs, 381, 254))
        Assert.Equal(Color.Blue.ToArgb(), Pixel(objImgs, 381, 508))
        Assert.Equal(Color.Red.ToArgb(), Pixel(objImgs, 381, 762))
        ' The pen lift leaves no line from the end of one stroke to the start of the next.
        Assert.Equal(Color.White.ToArgb(), Pixel(objImgs, 381, 381))
        Assert.Equal(Color.White.ToArgb(), Pixel(objImgs, 2000, 1500))
        ' A selected field is outlined, not filled.
        Assert.Equal(Color.Green.ToArgb(), Pixel(objImgs, 1100, 1000))
        Assert.Equal(Color.White.ToArgb(), Pixel(objImgs, 1100, 1100))
        ' Below ratio 50 the black pen of width 2 is widened to 5.
        Assert.Equal(Color.White.ToArgb(), Pixel(objImgs, 381, 256))
        objImgs.fnDrawImage(LoadPage(), 40)
        Assert.Equal(Color.Black.ToArgb(), Pixel(objImgs, 381, 256))
    End Sub

    <Fact>
    Public Sub DrawImageExDrawsOverTheBackgroundImage()
        Dim strTif As String = TempPath(".tif")
        Using objBack As Bitmap = Photo(Color.Olive)
            objBack.Save(strTif, ImageFormat.Tiff)
        End Using
        Dim objImgs As New clsImgDatas
        objImgs.BackGroundTifFile = strTif
        objImgs.fnDrawImageEx(LoadPage(), 100)
        ' The point is far from every stroke yet reads olive, so the background image covers it
        ' instead of white.
        Assert.Equal(Color.Olive.ToArgb(), Pixel(objImgs, 2000, 1500))
        Assert.Equal(Color.Red.ToArgb(), Pixel(objImgs, 381, 762))
    End Sub

    <Fact>
    Public Sub DrawImageExDbFillsSelectedFieldsUnlessPrinting()
        Dim objImgs As New clsImgDatas
        With objImgs.HccDataSelects.Add("sel")
            .DataFlag = 1
            .DTop = 100 : .DLeft = 100 : .DWidth = 20 : .DHight = 20
        End With
        With objImgs.HccDataSelects.Add("other")
            .DTop = 150 : .DLeft = 150 : .DWidth = 20 : .DHight = 20
        End With
        Dim objDnt As DntData = LoadPage()

        objImgs.fnDrawImageExDb(objDnt, 100)
        Dim objFill As Color = objImgs.BmpObject.GetPixel(1100, 1100)
        ' The fill keeps red and green at 255 but mixes blue, so blue is checked as a range to
        ' allow for rounding.
        Assert.Equal({255, 255}, {CInt(objFill.R), CInt(objFill.G)})
        Assert.InRange(CInt(objFill.B), 126, 129)
        ' "other" keeps DataFlag 0, so its area from 1500 to 1700 stays white.
        Assert.Equal(Color.White.ToArgb(), Pixel(objImgs, 1600, 1600))
        Assert.Equal(Color.Blue.ToArgb(), Pixel(objImgs, 381, 508))

        ' With the fourth argument True the selected field's centre stays white.
        objImgs.fnDrawImageExDb(objDnt, 100, False, True)
        Assert.Equal(Color.White.ToArgb(), Pixel(objImgs, 1100, 1100))
    End Sub

    <Fact>
    Public Sub DrawImageExBeLoadsTheFileItself()
        Dim objImgs As New clsImgDatas
        Dim strFile As String = WriteDnt(A4W, A4H, Strokes)
        ' A missing file makes fnDrawImageExBe return 0; a loaded and drawn one returns 1.
        Assert.Equal(0L, objImgs.fnDrawImageExBe(TempPath(".dnt"), 100))
        Assert.Equal(1L, objImgs.fnDrawImageExBe(strFile, 100))
        Assert.Equal(enmPaperSize.enmA4, objImgs.PaperSize)
        Assert.Equal(enmPaper.enmHol, objImgs.PaperDir)
        Assert.Equal(Color.Blue.ToArgb(), Pixel(objImgs, 381, 508))
        ' Pens keep their width 2, and a selected field is left out when printing.
        Assert.Equal(Color.White.ToArgb(), Pixel(objImgs, 381, 256))
        With objImgs.HccDataSelects.Add()
            .DataFlag = 1
            .DTop = 100 : .DLeft = 100 : .DWidth = 20 : .DHight = 20
        End With
        ' The sixth argument True leaves out even the selected field's outline, so its top edge
        ' stays white.
        objImgs.fnDrawImageExBe(strFile, 100, , , , True)
        Assert.Equal(Color.White.ToArgb(), Pixel(objImgs, 1100, 1000))
    End Sub

    <Fact>
    Public Sub OnePhotoIsFittedToTheLeftHalf()
        Dim objImgs As New clsImgDatas
        Dim objPhoto As clsImgData = objImgs.Add("p")
        objPhoto.ImageJpeg = Photo(Color.Lime)
        objImgs.fnDrawImage(LoadPage(), 100)
        ' The 1485 by 2100 photo area less a 100 margin is 1285 by 1900; a 4:3 photo fits its width.
        Assert.Equal({100.0F, 568.0F, 1285.0F, 964.0F}, {objPhoto.DLeft, objPhoto.DTop, objPhoto.DWidth, objPhoto.DHeight})
        Assert.Equal(Color.Lime.ToArgb(), Pixel(objImgs, 700, 1000))
        Assert.Equal(Color.White.ToArgb(), Pixel(objImgs, 2000, 1000))

        ' Once DeleteAllCollection empties the collection, the next draw leaves the old photo area
        ' white.
        objImgs.DeleteAllCollection()
        Assert.Equal(0, objImgs.Count)
        objImgs.fnDrawImage(LoadPage(), 100)
        Assert.Equal(Color.White.ToArgb(), Pixel(objImgs, 700, 1000))

        ' A photo taller than the area for its width fits the area's height.
        objPhoto = objImgs.Add("tall")
        objPhoto.ImageJpeg = New Bitmap(100, 300)
        objImgs.fnDrawImage(LoadPage(), 100)
        ' A 100 by 300 photo fitted to height 1900 is 633.33 wide, giving 633, and sits at the
        ' area's top, 100.
        Assert.Equal({100.0F, 633.0F, 1900.0F}, {objPhoto.DTop, objPhoto.DWidth, objPhoto.DHeight})
    End Sub

    <Fact>
    Public Sub PhotosGoInTwoColumnsAndAFloatingPhotoStays()
        Dim objImgs As New clsImgDatas
        Dim objFlot As clsImgData = objImgs.Add()
        objFlot.ImageJpeg = Photo(Color.Lime)
        objFlot.FlotImage = True
        objFlot.DLeft = 2000 : objFlot.DTop = 1500 : objFlot.DWidth = 40 : objFlot.DHeight = 30
        For intI As Integer = 1 To 2
            objImgs.Add().ImageJpeg = Photo(Color.Gray)
        Next
        objImgs.fnDrawImage(LoadPage(), 100)

        ' The floating photo keeps its own box and is drawn there, so pixel 2020, 1515 is lime.
        Assert.Equal({2000.0F, 1500.0F, 40.0F}, {objFlot.DLeft, objFlot.DTop, objFlot.DWidth})
        Assert.Equal(Color.Lime.ToArgb(), Pixel(objImgs, 2020, 1515))
        ' The second photo is in the right column of the first row, the third in the left column
        ' of the second row.
        Assert.Equal({742.5F, 100.0F}, {objImgs(2).DLeft, objImgs(2).DTop})
        Assert.Equal({100.5F, 1050.0F}, {objImgs(3).DLeft, objImgs(3).DTop})
        Assert.Equal(Color.Gray.ToArgb(), Pixel(objImgs, 1000, 300))
        Assert.Equal(Color.Gray.ToArgb(), Pixel(objImgs, 300, 1200))
    End Sub

    <Theory>
    <InlineData(enmImgFileType.enmJpg, "Jpeg")>
    <InlineData(enmImgFileType.enmBmp, "Bmp")>
    <InlineData(enmImgFileType.enmGif, "Gif")>
    <InlineData(enmImgFileType.enmTif, "Tiff")>
    <InlineData(enmImgFileType.enmPdf, "Jpeg")>
    Public Sub SaveImageWritesEachType(ByVal intType As enmImgFileType, ByVal strFormat As String)
        Dim objImgs As New clsImgDatas
        objImgs.fnDrawImage(LoadPage(), 100)
        Dim strFile As String = TempPath(".img")
        Assert.Equal(1L, objImgs.fnSaveImage(strFile, 80, intType))
        Using objSaved As Image = Image.FromFile(strFile)
            ' ImageFormatConverter turns RawFormat into names such as "Jpeg" and "Tiff".
            Assert.Equal(strFormat, New ImageFormatConverter().ConvertToString(objSaved.RawFormat))
            Assert.Equal(New Size(2970, 2100), objSaved.Size)
        End Using
    End Sub

    <Fact>
    Public Sub SaveImageWithoutBitmapOrFolderWritesNothing()
        Dim strFile As String = TempPath(".jpg")
        ' A Nothing bitmap writes no file.
        clsImgDatas.SaveImage(Nothing, strFile, 80)
        Dim objImgs As New clsImgDatas
        ' Before any draw there is no bitmap, so fnSaveImage returns 0 and creates nothing.
        Assert.Equal(0L, objImgs.fnSaveImage(strFile, 80))
        Assert.False(File.Exists(strFile))

        objImgs.fnDrawImage(LoadPage(), 100)
        ' The folder is not created, so the save fails and returns -1.
        Assert.Equal(-1L, objImgs.fnSaveImage(Path.Combine(TempPath(""), "page.jpg"), 80))
    End Sub

    <Fact>
    Public Sub DeleteTempoImgEmptiesImgTmp()
        Dim strTmp As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyPictures), "ImgTmp")
        ' The folder is created here so the test runs on a machine without it.
        Directory.CreateDirectory(strTmp)
        Dim strFile As String = Path.Combine(strTmp, "page.jpg")
        File.WriteAllText(strFile, "x")
        Call New clsImgDatas().sbDeleteTempoImg()
        Assert.False(File.Exists(strFile))
    End Sub

    <Fact>
    Public Sub CalcDefScalesTheOffset()
        Dim objImgs As New clsImgDatas
        ' Both return the first value times the third over the second: 2000 times 10 over 1000 is
        ' 20, and 1000 times 10 over 2000 is 5.
        Assert.Equal(20.0F, objImgs.fnCalcDefX(2000, 1000, 10))
        Assert.Equal(5.0F, objImgs.fnCalcDefY(1000, 2000, 10))
        ' An overflowing product returns 0.
        Assert.Equal(0.0F, objImgs.fnCalcDefX(Integer.MaxValue, 1, 2))
    End Sub

    <Fact>
    Public Sub FailedDrawIsLogged()
        Dim objImgs As New clsImgDatas
        ' LogFileName uses backslashes, so they become the platform separator before the path is
        ' checked.
        Dim strLog As String = gobjLogging.LogFileName.Replace("\"c, Path.DirectorySeparatorChar)
        ' Deleting the log folder checks that ErrLog recreates it.
        If Directory.Exists(Path.GetDirectoryName(strLog)) Then Directory.Delete(Path.GetDirectoryName(strLog), True)
        ' A Nothing page makes the draw throw; the error is caught and logged under this method's
        ' name.
        objImgs.fnDrawImage(Nothing, 100)
        Assert.Contains(vbTab & "ERR" & vbTab & " clsImgDatas.fnDrawImage[", File.ReadAllText(strLog))

        ' A log that can't be written does not throw into the draw's error path.
        gobjLogging.LogFileName = Path.Combine(strLog, "sub", "DntFile.log")
        objImgs.fnDrawImage(Nothing, 100)
    End Sub

    <Fact>
    Public Sub PenSettingsTakeOleColoursAndIgnoreBadValues()
        Dim objImgs As New clsImgDatas
        objImgs.PenBlackColor = ColorTranslator.ToOle(Color.Lime)
        ' -1 is ignored, so the lime colour stays.
        objImgs.PenBlackColor = -1
        objImgs.PenBlackWidth = 9
        ' 0 and -2 are ignored, so width 9 stays. At ratio 100 there is no widening, so a 9-pixel
        ' line reaches y 258, 4 below its centre.
        objImgs.PenBlackWidth = 0
        objImgs.PenBlackWidth = -2
        objImgs.fnDrawImage(LoadPage(), 100)
        Assert.Equal(ColorTranslator.ToOle(Color.Lime), CInt(objImgs.PenBlackColor))
        Assert.Equal(Color.Lime.ToArgb(), Pixel(objImgs, 381, 258))
    End Sub
End Class
