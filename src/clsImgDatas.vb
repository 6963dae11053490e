' Keeps a collection of photo entries and renders them onto an off-screen bitmap, together with
' pen strokes and selection rectangles taken from a DntData object, over an optional background
' image. Each draw method builds a new bitmap from the DntData display size and paints the
' background, or white when there is none. It then works out a photo area from the paper direction
' and passes it to fnDrawJpeg, which places the photos through fnCalcDrawArea and sbDrawPhotoFrm.
' Finally it draws the strokes through fnDrawDntBmp or fnDrawDntBmpExDb, using pens from
' sbSetPenColor. The finished bitmap stays in BmpObject, and fnSaveImage writes it as JPEG, BMP,
' GIF or TIFF. Errors go to gobjLogging, which the constructor creates and configures.
Imports System.IO
Imports System.Drawing
Imports System.Drawing.Imaging

''' <summary>
''' For Each over an instance walks the clsImgData items in mCol through GetEnumerator. Item, Count,
''' Add and Remove pass straight to that Collection, so positions are 1-based, as in a Visual Basic
''' Collection.
''' </summary>
Public Class clsImgDatas
    Implements System.Collections.IEnumerable

    '画像データコレクション
    Private mCol As Collection


    '　作成　ϖの延長で透過画像の描画
    Private mobjBackGroundTif As Image
    '拡大縮小なしで透過する。
    Private mobjBmpObject As Bitmap

    '表示される画像の横
    Private mintPicWidth As Integer
    '表示される画像の縦
    Private mintPicHeight As Integer

    ''' <summary>
    ''' Horizontal stroke offset. fnDrawImage, fnDrawImageEx and fnDrawImageExDb hand it to the
    ''' stroke drawers, which multiply it by 10 before adding it to every point.
    ''' </summary>
    Private mintDefX As Integer
    Private mintDefY As Integer

    Private mintPicRatio As Integer

    '背景の書類のファイル名
    Private mstrBackGroundTifFile As String

    '元の解像度の画像の大きさ
    Private mintJpegDrawWidth As Integer
    ''' <summary>
    ''' Together with mintJpegDrawWidth, this is the size of the photo area handed to fnDrawJpeg;
    ''' JpegDrawHight describes when it changes.
    ''' </summary>
    Private mintJpegDrawHight As Integer

    ''' <summary>
    ''' Selection records. The stroke drawers outline or fill the bounds of each record whose
    ''' DataFlag is 1, scaling DTop, DLeft, DWidth and DHight by 10. The constructor creates this
    ''' list, so For Each finds one unless HccDataSelects is set to Nothing.
    ''' </summary>
    Private mvarHccDataSelects As clsDataValues
    '書類画像の用紙サイズに対する割合
    Private mintDivisionM As Integer = 5
    ''' <summary>
    ''' DivisionM divided by DivisionD is the share of the bitmap that fnDrawImage and fnDrawImageEx
    ''' give to photos. With the defaults of 5/10, a 1000-wide horizontal page reserves 500 units of
    ''' width.
    ''' </summary>
    Private mintDivisionD As Integer = 10

    ''' <summary>
    ''' fnDrawDntBmpExDb fills selections with this color at alpha 128, which is about half
    ''' transparent.
    ''' </summary>
    Private mlngSelColor As Color = Color.Yellow

    ''' <summary>
    ''' fnDrawImageExBe copies the PPSize and PPDir of the loaded file into these fields. The
    ''' drawing code itself takes the direction from the DntData it is given.
    ''' </summary>
    Public PaperSize As enmPaperSize
    Public PaperDir As enmPaper

    ''' <summary>
    ''' Stroke widths for each color. sbSetPenColor uses these in place of the width it is passed,
    ''' and fnDrawImage also derives its width from the black one.
    ''' </summary>
    Private mlngPenBlackWidth As Long = 2
    Private mlngPenBlueWidth As Long = 2
    Private mlngPenRedWidth As Long = 2

    ''' <summary>
    ''' Held as Color values, but read and written as OLE color numbers by PenBlackColor,
    ''' PenRedColor and PenBlueColor.
    ''' </summary>
    Private mlngPenBlackColor As Color = Color.Black
    Private mlngPenRedColor As Color = Color.Red
    Private mlngPenBlueColor As Color = Color.Blue

    Public Property SelectColor() As Color
        Get
            SelectColor = mlngSelColor
        End Get
        Set(ByVal Value As Color)
            '-----<ｴﾗｰﾄﾗｯﾌﾟ>-----
            On Error Resume Next
            '-----------------------
            mlngSelColor = Value
        End Set
    End Property

    ''' <summary>
    ''' The value is an OLE color, whose lowest byte is red, then green, then blue, so 255 reads
    ''' back as pure red. Negative values are ignored. A value too large for the Integer parameter
    ''' of FromOle raises an overflow, which the Catch swallows. In both cases the previous color
    ''' stays.
    ''' </summary>
    Public Property PenBlackColor() As Long
        Get
            PenBlackColor = ColorTranslator.ToOle(mlngPenBlackColor)
        End Get
        Set(ByVal Value As Long)
            Try
                If Value >= 0 Then
                    mlngPenBlackColor = ColorTranslator.FromOle(Value)
                End If
            Catch ex As Exception

            End Try
        End Set
    End Property
    ''' <summary>
    ''' Uses the same OLE conversion, negative-value guard and silent failure as PenBlackColor, for
    ''' the red stroke color.
    ''' </summary>
    Public Property PenRedColor() As Long
        Get
            PenRedColor = ColorTranslator.ToOle(mlngPenRedColor)
        End Get
        Set(ByVal Value As Long)
            Try
                If Value >= 0 Then
                    mlngPenRedColor = ColorTranslator.FromOle(Value)
                End If
            Catch ex As Exception

            End Try

        End Set
    End Property
    ''' <summary>
    ''' Uses the same OLE conversion, negative-value guard and silent failure as PenBlackColor, for
    ''' the blue stroke color.
    ''' </summary>
    Public Property PenBlueColor() As Long
        Get
            PenBlueColor = ColorTranslator.ToOle(mlngPenBlueColor)
        End Get
        Set(ByVal Value As Long)
            Try
                If Value >= 0 Then
                    mlngPenBlueColor = ColorTranslator.FromOle(Value)
                End If
            Catch ex As Exception

            End Try

        End Set
    End Property

    ''' <summary>
    ''' Zero or negative widths are ignored, so a width set through this property is never below 1
    ''' when sbSetPenColor builds a pen from it.
    ''' </summary>
    Public Property PenBlackWidth() As Long
        Get
            PenBlackWidth = mlngPenBlackWidth
        End Get
        Set(ByVal Value As Long)
            If Value > 0 Then mlngPenBlackWidth = Value
        End Set
    End Property
    ''' <summary>
    ''' Follows the same positive-only rule as PenBlackWidth.
    ''' </summary>
    Public Property PenRedWidth() As Long
        Get
            PenRedWidth = mlngPenRedWidth
        End Get
        Set(ByVal Value As Long)
            If Value > 0 Then mlngPenRedWidth = Value
        End Set
    End Property
    Public Property PenBlueWidth() As Long
        Get
            PenBlueWidth = mlngPenBlueWidth
        End Get
        Set(ByVal Value As Long)
            If Value > 0 Then mlngPenBlueWidth = Value
        End Set
    End Property

    ''' <summary>
    ''' A zero or negative value is replaced by 10, so the DivisionM / DivisionD ratio in the draw
    ''' methods never divides by zero.
    ''' </summary>
    Property DivisionD() As Integer
        Get
            DivisionD = mintDivisionD
        End Get
        Set(ByVal Value As Integer)
            '-----<ｴﾗｰﾄﾗｯﾌﾟ>-----
            On Error Resume Next
            If Value <= 0 Then
                Value = 10
            End If
            mintDivisionD = Value
        End Set
    End Property
    ''' <summary>
    ''' A zero or negative value falls back to 5, which with DivisionD at 10 restores the half-page
    ''' photo area.
    ''' </summary>
    Property DivisionM() As Integer
        Get
            DivisionM = mintDivisionM
        End Get
        Set(ByVal Value As Integer)
            '-----<ｴﾗｰﾄﾗｯﾌﾟ>-----
            On Error Resume Next
            If Value <= 0 Then
                Value = 5
            End If
            mintDivisionM = Value
        End Set
    End Property

    ''' <summary>
    ''' Replacing this swaps the selection list that the stroke drawers walk. If it is set to
    ''' Nothing, their For Each throws, and the exception is logged, which ends that stroke pass.
    ''' </summary>
    Property HccDataSelects() As clsDataValues
        Get
            HccDataSelects = mvarHccDataSelects
        End Get
        Set(ByVal Value As clsDataValues)
            '-----<ｴﾗｰﾄﾗｯﾌﾟ>-----
            On Error Resume Next
            '-----------------------
            mvarHccDataSelects = Value
        End Set
    End Property

    ''' <summary>
    ''' The name is stored even when no such file exists, and in that case the background is cleared
    ''' so later draws fill white. If Image.FromFile fails, On Error Resume Next skips the
    ''' assignment and the previous background image stays.
    ''' </summary>
    Property BackGroundTifFile() As String
        Get
            BackGroundTifFile = mstrBackGroundTifFile
        End Get
        Set(ByVal Value As String)
            '-----<ｴﾗｰﾄﾗｯﾌﾟ>-----
            On Error Resume Next
            mstrBackGroundTifFile = Value
            If File.Exists(Value) Then
                mobjBackGroundTif = Image.FromFile(Value)
            Else
                mobjBackGroundTif = Nothing
            End If
        End Set
    End Property
    ''' <summary>
    ''' Sets the image directly and leaves BackGroundTifFile as it was, so the two can describe
    ''' different images.
    ''' </summary>
    Property BackGroundTif() As Image
        Get
            BackGroundTif = mobjBackGroundTif
        End Get
        Set(ByVal Value As Image)
            mobjBackGroundTif = Value
        End Set
    End Property
    ''' <summary>
    ''' Holds the bitmap rendered by the latest draw call. Every draw call replaces it, and
    ''' fnSaveImage writes whatever it holds.
    ''' </summary>
    Property BmpObject() As Bitmap
        Get

            BmpObject = mobjBmpObject

        End Get
        Set(ByVal Value As Bitmap)

            mobjBmpObject = Value

        End Set
    End Property


    ''' <summary>
    ''' Each draw call recomputes this before fnDrawJpeg reads it. The exception is a paper
    ''' direction that matches neither enmHol nor enmVer: then a nonzero value from before is kept,
    ''' and zero falls back to the bitmap height.
    ''' </summary>
    Property JpegDrawHight() As Integer
        Get
            JpegDrawHight = mintJpegDrawHight
        End Get
        Set(ByVal Value As Integer)
            mintJpegDrawHight = Value
        End Set
    End Property

    ''' <summary>
    ''' Follows the same rule as JpegDrawHight, falling back to the bitmap width.
    ''' </summary>
    Property JpegDrawWidth() As Integer
        Get
            JpegDrawWidth = mintJpegDrawWidth
        End Get
        Set(ByVal Value As Integer)
            mintJpegDrawWidth = Value
        End Set
    End Property

    Property DefX() As Integer
        Get
            DefX = mintDefX
        End Get
        Set(ByVal Value As Integer)
            mintDefX = Value
        End Set
    End Property

    Property DefY() As Integer
        Get
            DefY = mintDefY
        End Get
        Set(ByVal Value As Integer)
            mintDefY = Value
        End Set
    End Property

    ''' <summary>
    ''' sbChangeScaleMode writes this and PicHeight from the paper size and ratio.
    ''' </summary>
    Property PicWidth() As Integer
        Get
            PicWidth = mintPicWidth
        End Get
        Set(ByVal Value As Integer)
            mintPicWidth = Value
        End Set
    End Property
    Property PicHeight() As Integer
        Get
            PicHeight = mintPicHeight
        End Get
        Set(ByVal Value As Integer)
            mintPicHeight = Value
        End Set
    End Property

    Property PicRatio() As Integer
        Get
            PicRatio = mintPicRatio
        End Get
        Set(ByVal Value As Integer)
            mintPicRatio = Value
        End Set
    End Property


    '出力する為の大きさを決める。(A4固定）
    Public Sub sbChangeScaleMode(ByVal objDnt As DntData, Optional ByVal lngRatio As Long = 100)

        ' Chooses a page of 297 by 210 when objDnt.PaperSize is nonzero, or 210 by 148 otherwise.
        ' It scales both by lngRatio percent and stores them in PicWidth and PicHeight, swapping
        ' the two when PaperDirection is zero. Example with PaperSize and PaperDirection set and
        ' lngRatio 100: the ratio becomes 98, so PicWidth is 297 × 0.98 = 291.06 → 291 and
        ' PicHeight is 210 × 0.98 = 205.8 → 206, because assigning to Integer rounds.
        Dim intAW As Integer = 297
        Dim intAH As Integer = 210

        Dim intBaseW As Integer = intAH
        ' CInt rounds halves to even, so 297 / 2 = 148.5 gives 148.
        Dim intBaseH As Integer = CInt(intAW / 2)

        Dim lngWidth As Long = 0
        Dim lngHight As Long = 0
        Dim sngRatio As Single = 1

        '-----<ｴﾗｰﾄﾗｯﾌﾟ>-----
        On Error Resume Next
        '-----------------------
        If lngRatio = 0 Then lngRatio = 100
        ' Zero means the default, and both zero and 100 end at 98 percent, so a 100 percent
        ' request comes out slightly smaller. Any other value, including one above 100, is used as
        ' given.
        If lngRatio = 100 Then lngRatio = 98

        sngRatio = lngRatio / 100

        ' With no data object or no items, the sizes from an earlier call stay unchanged.
        If objDnt Is Nothing Then Exit Sub
        If objDnt.DntDataItems.Count = 0 Then Exit Sub
        ' PaperSize and PaperDirection are tested as booleans, so any nonzero value counts as
        ' true.
        If objDnt.PaperSize Then
            lngWidth = intAW
            lngHight = intAH
        Else
            lngWidth = intBaseW
            lngHight = intBaseH
        End If

        If objDnt.PaperDirection Then
            mintPicWidth = lngWidth * sngRatio
            mintPicHeight = lngHight * sngRatio
        Else
            mintPicWidth = lngHight * sngRatio
            mintPicHeight = lngWidth * sngRatio
        End If
' Under On Error Resume Next a failing statement is skipped and execution continues. This check
' therefore logs only the last error that occurred, once, at the end.
SBtm:

        '-----<ｴﾗｰﾄﾗｯﾌﾟ>-----
        If Err.Number <> 0 Then
            Call gobjLogging.ErrLog(-1, "ERR", " clsImgDatas.sbChangeScaleMode[" & Err.Description & "]", "")
        End If
        '-----------------------
    End Sub
    ''' <summary>
    ''' Lays out every photo in mCol inside a region of intBaseWidth by intBaseHeight that keeps a
    ''' 100-unit margin on each side. It stores each photo's draw rectangle through fnCalcDrawArea
    ''' and optionally frames each cell, then draws all the photos in a second pass. intDefX and
    ''' intDefY shift only that final drawing, not the layout.
    ''' </summary>
    Public Function fnDrawJpeg(ByVal g As Graphics, ByVal intPaperDir As enmPaper, ByVal intBaseWidth As Integer, ByVal intBaseHeight As Integer, ByVal intDefX As Integer, ByVal intDefY As Integer, ByVal blnPhotoFrm As Boolean) As Long
        Dim lngIndex As Integer

        '-----<ｴﾗｰﾄﾗｯﾌﾟ>-----
        On Error Resume Next
        '-----------------------
        '用紙の下の罫線の幅
        Dim intCntDiv As Integer
        Dim intCntX As Integer
        Dim intCntY As Integer
        Dim lngMaxHight As Integer = 100
        Dim intViewportHightD As Integer
        Dim intViewportWidthD As Integer
        Dim sngScale As Single
        Dim lngResult As Long
        Dim intViewportHightM As Integer
        Dim intViewportWidthM As Integer
        Dim intDrawHight As Integer
        Dim intDrawWidth As Integer
        Dim intTop As Integer
        Dim intLeft As Integer
        Dim lngMaxWidth As Integer = 100

        ' For a 1000 by 800 region the viewport is 800 by 600.
        intViewportWidthD = intBaseWidth - (lngMaxWidth * 2)

        intViewportHightD = intBaseHeight - (lngMaxHight * 2)

        ' An empty collection draws nothing, and no frames are drawn either.
        If mCol.Count = 0 Then Exit Function
        With mCol
            sngScale = (intViewportHightD - lngMaxHight * 2) / (intViewportWidthD - lngMaxWidth * 2)

            intCntDiv = mCol.Count
            ' One photo gets a single cell. Two or more use two columns and as many rows as
            ' needed, and both paper directions give the same grid: five photos give 2 columns by
            ' 3 rows.
            If intCntDiv = 1 Then
                intCntX = 1
                intCntY = 1
            Else
                If intPaperDir = enmPaper.enmVer Then
                    intCntX = 2
                    If intCntDiv Mod 2 = 0 Then
                        intCntY = intCntDiv \ 2
                    Else
                        intCntY = (intCntDiv \ 2) + 1
                    End If
                Else
                    intCntX = 2
                    If intCntDiv Mod 2 = 0 Then
                        intCntY = intCntDiv \ 2
                    Else
                        intCntY = intCntDiv \ 2 + 1
                    End If
                End If
            End If
            Select Case intCntDiv
                Case 1
                    Dim objImg As clsImgData

                    For Each objImg In mCol
                        ' The single photo is fitted to the whole viewport, with its box placed at
                        ' top 100 and left 100, which are the margins.
                        lngResult = fnCalcDrawArea(objImg, sngScale, intViewportHightD, intViewportWidthD, lngMaxHight, lngMaxWidth)
                    Next

                    sbDrawPhotoFrm(1, g, lngMaxHight, lngMaxWidth, intViewportWidthD, intViewportHightD, blnPhotoFrm)

                Case Else
                    lngIndex = 0
                    ' Each cell is its share of the viewport minus another 100 units. With an 800
                    ' by 600 viewport and four photos in a 2 by 2 grid, the cells are 300 wide and
                    ' 200 high.
                    intViewportHightM = (intViewportHightD / intCntY) - lngMaxHight
                    intViewportWidthM = (intViewportWidthD / intCntX) - lngMaxWidth
                    Dim objImg As clsImgData
                    For Each objImg In mCol

                        ' If the photo, scaled to the cell height, would be wider than the cell,
                        ' the box keeps the cell width and takes the height that width gives.
                        ' Otherwise the box is the full cell. A 400 by 300 photo in a 300 by 200
                        ' cell scales to 266.7 wide, which fits, so its box is 300 by 200.
                        If (intViewportHightM / objImg.ImageJpeg.Height * objImg.ImageJpeg.Width) > intViewportWidthM Then
                            intDrawHight = intViewportWidthM / objImg.ImageJpeg.Width * objImg.ImageJpeg.Height
                            intDrawWidth = intViewportWidthM
                        Else
                            intDrawHight = intViewportHightM
                            intDrawWidth = intViewportWidthM
                        End If

                        ' Odd-numbered photos go in the left column at 100 and even-numbered ones
                        ' at 200 plus the box width, and each pair shares a row. With the 600-high
                        ' viewport above and two rows, the third photo sits in row 1 at top 100 +
                        ' 300 = 400.
                        lngIndex = lngIndex + 1
                        If (lngIndex Mod 2) <> 0 Then
                            intLeft = lngMaxWidth
                        Else
                            intLeft = (lngMaxWidth * 2) + intDrawWidth
                        End If
                        intTop = lngMaxHight + ((intViewportHightD / intCntY) * ((lngIndex - 1) \ 2))
                        sngScale = ((intDrawHight - (lngMaxHight * 2)) / 2) / ((intViewportWidthD - (lngMaxWidth * 2)) / 2)

                        lngResult = fnCalcDrawArea(objImg, sngScale, intDrawHight, intDrawWidth, intTop, intLeft)

                        ' The frame outlines the box, which can be larger than the photo fitted
                        ' inside it.
                        sbDrawPhotoFrm(lngIndex, g, intTop, intLeft, intDrawWidth, intDrawHight, blnPhotoFrm)

                    Next
            End Select

            ' The drawing pass uses each photo's stored DLeft, DTop, DWidth and DHeight. A photo
            ' flagged FlotImage is therefore drawn where it was last placed rather than in its
            ' cell.
            For Each objImg As clsImgData In mCol
                With objImg
                    g.DrawImage(.ImageJpeg, .DLeft + intDefX, .DTop + intDefY, .DWidth, .DHeight)
                End With
            Next
        End With

SBtm:

        '-----<ｴﾗｰﾄﾗｯﾌﾟ>-----
        If Err.Number <> 0 Then
            Call gobjLogging.ErrLog(-1, "ERR", " clsImgDatas.fnDrawJpeg[" & Err.Description & "]", "")
        End If
        '-----------------------

    End Function

    ''' <summary>
    ''' Draws a cell outline only when blnPhotoFrm is set. The color follows the photo's 1-based
    ''' position: 1 red, 2 blue, 3 green, 4 yellow, then red again at 5. These are the shared stock
    ''' pens, so none is disposed.
    ''' </summary>
    Private Sub sbDrawPhotoFrm(ByVal intCnt As Integer, ByRef g As Graphics,
                           ByVal intTop As Integer, ByVal intLeft As Integer,
                           ByVal intWidth As Integer, ByVal intHight As Integer, ByVal blnPhotoFrm As Boolean)

        '枠を表示する場合に枠を書く

        If blnPhotoFrm = False Then Exit Sub

        Select Case (intCnt Mod 4)
            Case 0
                g.DrawRectangle(Pens.Yellow, intLeft, intTop, intWidth, intHight)
            Case 1
                g.DrawRectangle(Pens.Red, intLeft, intTop, intWidth, intHight)
            Case 2
                g.DrawRectangle(Pens.Blue, intLeft, intTop, intWidth, intHight)
            Case 3
                g.DrawRectangle(Pens.Green, intLeft, intTop, intWidth, intHight)
            Case 4
                g.DrawRectangle(Pens.HotPink, intLeft, intTop, intWidth, intHight)
        End Select
    End Sub

    ''' <summary>
    ''' Fits the photo inside a box of intPicW by intPicH, keeping its aspect ratio, centers it, and
    ''' stores the result in the item's DLeft, DTop, DWidth and DHeight. Returns -1 when the item
    ''' has no image and 0 otherwise. Example, a 400 by 300 photo in a 300 by 200 box at top and
    ''' left 100: 200 × 400 is less than 300 × 300, so the height is 200 and the width is 200 × 400
    ''' / 300 = 266.7 → 267.
    ''' </summary>
    Private Function fnCalcDrawArea(ByRef objImg As clsImgData, ByVal sngDrawRatio As Single, ByVal intPicH As Integer, ByVal intPicW As Integer, ByVal intPicTop As Integer, ByVal intPicLeft As Integer) As Long

        Dim intHight As Integer
        Dim intWidth As Integer
        Dim intImgHight As Integer
        Dim intImgWidth As Integer
        Dim lngResult As Long = 0

        '-----<ｴﾗｰﾄﾗｯﾌﾟ>-----
        On Error Resume Next
        '-----------------------

        If objImg.ImageJpeg Is Nothing Then
            Return (-1)
        End If
        intImgWidth = objImg.ImageJpeg.Width
        intImgHight = objImg.ImageJpeg.Height

        ' Both branches are the same. A box taller than the photo for its width matches the box
        ' width, any other box matches the box height, so the photo never leaves the box.
        If intImgHight - intImgWidth > 0 Then
            If intPicH * intImgWidth - intPicW * intImgHight > 0 Then
                intWidth = intPicW
                intHight = (intPicW * intImgHight) / intImgWidth
            Else
                intWidth = (intPicH * intImgWidth) / intImgHight
                intHight = intPicH
            End If
        Else
            If intPicH * intImgWidth - intPicW * intImgHight > 0 Then
                intWidth = intPicW
                intHight = (intPicW * intImgHight) / intImgWidth
            Else
                intWidth = (intPicH * intImgWidth) / intImgHight
                intHight = intPicH
            End If
        End If

        ' Items flagged FlotImage keep the rectangle they already hold; only the others are
        ' repositioned.
        If objImg.FlotImage = True Then
        Else
            objImg.DHeight = intHight
            objImg.DWidth = intWidth
            ' Centers the photo in the box. Continuing the example, DTop = 100 + 100 − 100 = 100
            ' and DLeft = 100 + 150 − 133.5 = 116.5, which is stored as 116 because the conversion
            ' to Integer rounds halves to even.
            objImg.DTop = intPicTop + (intPicH / 2) - (intHight / 2)
            objImg.DLeft = intPicLeft + (intPicW / 2) - (intWidth / 2)
        End If
SBtm:

        '-----<ｴﾗｰﾄﾗｯﾌﾟ>-----
        If Err.Number <> 0 Then
            Call gobjLogging.ErrLog(-1, "ERR", " clsImgDatas.fnCalcDrawArea[" & Err.Description & "]", "")
        End If
        '-----------------------

        Return (lngResult)

    End Function


    '画像をデータ応じて描画する。
    Public Sub fnDrawImage(ByVal objDnt As DntData, ByVal intRatio As Integer, Optional ByVal blnPhotoFrm As Boolean = False)

        ' Renders the page into a new BmpObject sized objDnt.DispWidth by DispHight. It paints the
        ' background or white, then the photos in the area set by DivisionM and DivisionD, then
        ' the selection outlines and the pen strokes offset by DefX and DefY. intDx and intDy are
        ' still zero when fnDrawJpeg receives them, so the photos get no extra offset. An
        ' exception is logged and ends the method; BmpObject then holds whatever was drawn so far,
        ' or Nothing if the bitmap could not be created.
        Dim intDx As Integer
        Dim intDy As Integer

        Dim intWidth As Integer
        Dim intHeight As Integer
        Dim lngResult As Long
        Dim pPen As Pen
        Dim sngDX As Single = 0
        Dim sngDY As Single = 0
        Dim intPenWidth As Integer

        Try
            ' Sets the stroke width from the zoom ratio and the black pen width. With a width of
            ' 2, a ratio of 40 gives 4, a ratio of 75 gives 2 × 1.5 = 3, and a ratio of 100 or
            ' more gives 2.
            Select Case intRatio
                Case Is < 50
                    intPenWidth = mlngPenBlackWidth * 2
                Case 50 To 99
                    intPenWidth = mlngPenBlackWidth * (3 / 2)
                Case Else
                    intPenWidth = mlngPenBlackWidth
            End Select

            If Not mobjBmpObject Is Nothing Then mobjBmpObject = Nothing

            intWidth = objDnt.DispWidth
            intHeight = objDnt.DispHight

            ' A zero or negative display size makes the Bitmap constructor throw
            ' ArgumentException, which the Catch logs.
            mobjBmpObject = New Bitmap(intWidth, intHeight)

            Dim graphicsImage As Graphics = Graphics.FromImage(mobjBmpObject)

            ' The background is stretched to fill the bitmap, whatever its own size.
            If mobjBackGroundTif Is Nothing Then
                graphicsImage.FillRectangle(Brushes.White, 0, 0, intWidth, intHeight)
            Else
                graphicsImage.DrawImage(mobjBackGroundTif, 0, 0, intWidth, intHeight)
            End If

            sngDX = mintDefX
            sngDY = mintDefY

            ' With no file name the photos may use the whole bitmap. Otherwise a horizontal page
            ' narrows the width of the photo area and a vertical page narrows its height: a 1000
            ' by 700 horizontal page with the 5/10 defaults gives a 500 by 700 area.
            If objDnt.DntFileName.Length = 0 Then
                mintJpegDrawHight = intHeight
                mintJpegDrawWidth = intWidth
            Else
                Select Case objDnt.PPDir
                    Case enmPaper.enmHol
                        mintJpegDrawHight = intHeight
                        mintJpegDrawWidth = intWidth * (mintDivisionM / mintDivisionD)
                    Case enmPaper.enmVer
                        mintJpegDrawHight = intHeight * (mintDivisionM / mintDivisionD)
                        mintJpegDrawWidth = intWidth
                End Select

            End If
            If mintJpegDrawHight = 0 Then mintJpegDrawHight = intHeight
            If mintJpegDrawWidth = 0 Then mintJpegDrawWidth = intWidth

            lngResult = fnDrawJpeg(graphicsImage, objDnt.PPDir, mintJpegDrawWidth, mintJpegDrawHight, intDx, intDy, blnPhotoFrm)

            ' Selections and strokes are drawn only when DntH and DntW are both nonzero. Otherwise
            ' the bitmap holds just the background and the photos.
            If (objDnt.DntH = 0) Or (objDnt.DntW = 0) Then
            Else
                pPen = Pens.Black
                lngResult = fnDrawDntBmp(objDnt, graphicsImage, intWidth, intHeight, sngDX, sngDY, intPenWidth, , pPen, , intRatio)
                intDx = mintDefX * 10
                intDy = mintDefY * 10
            End If

            ' Only the Graphics is released; the bitmap stays in BmpObject for fnSaveImage or the
            ' caller.
            graphicsImage.Dispose()

        Catch ex As Exception
            Call gobjLogging.ErrLog(-1, "ERR", " clsImgDatas.fnDrawImage[" & ex.Message & "]", "")
            Exit Sub
        End Try

    End Sub

    '画像をデータ応じて描画する。
    Public Sub fnDrawImageEx(ByVal objDnt As DntData, ByVal intRatio As Integer, Optional ByVal blnPhotoFrm As Boolean = False)

        ' Runs the same pipeline as fnDrawImage, but the stroke width comes from the ratio alone:
        ' 3 below 50, 2 from 50 to 99, and 1 otherwise. Its error log entry is labelled
        ' fnDrawImage.
        Dim intDx As Integer
        Dim intDy As Integer

        Dim intWidth As Integer
        Dim intHeight As Integer
        Dim lngResult As Long
        Dim pPen As Pen
        Dim sngDX As Single = 0
        Dim sngDY As Single = 0
        Dim intPenWidth As Integer

        Try
            Select Case intRatio
                Case Is < 50
                    intPenWidth = 3
                Case 50 To 99
                    intPenWidth = 2
                Case Else
                    intPenWidth = 1
            End Select

            If Not mobjBmpObject Is Nothing Then mobjBmpObject = Nothing

            intWidth = objDnt.DispWidth
            intHeight = objDnt.DispHight

            mobjBmpObject = New Bitmap(intWidth, intHeight)

            Dim graphicsImage As Graphics = Graphics.FromImage(mobjBmpObject)

            If mobjBackGroundTif Is Nothing Then
                graphicsImage.FillRectangle(Brushes.White, 0, 0, intWidth, intHeight)
            Else
                graphicsImage.DrawImage(mobjBackGroundTif, 0, 0, intWidth, intHeight)
            End If

            sngDX = mintDefX
            sngDY = mintDefY

            If objDnt.DntFileName.Length = 0 Then
                mintJpegDrawHight = intHeight
                mintJpegDrawWidth = intWidth
            Else
                Select Case objDnt.PPDir
                    Case enmPaper.enmHol
                        mintJpegDrawHight = intHeight
                        mintJpegDrawWidth = intWidth * (mintDivisionM / mintDivisionD)
                    Case enmPaper.enmVer
                        mintJpegDrawHight = intHeight * (mintDivisionM / mintDivisionD)
                        mintJpegDrawWidth = intWidth
                End Select

            End If
            If mintJpegDrawHight = 0 Then mintJpegDrawHight = intHeight
            If mintJpegDrawWidth = 0 Then mintJpegDrawWidth = intWidth

            lngResult = fnDrawJpeg(graphicsImage, objDnt.PPDir, mintJpegDrawWidth, mintJpegDrawHight, intDx, intDy, blnPhotoFrm)

            If (objDnt.DntH = 0) Or (objDnt.DntW = 0) Then
            Else
                pPen = Pens.Black
                lngResult = fnDrawDntBmp(objDnt, graphicsImage, intWidth, intHeight, sngDX, sngDY, intPenWidth, , pPen, , intRatio)
                intDx = mintDefX * 10
                intDy = mintDefY * 10
            End If

            graphicsImage.Dispose()

        Catch ex As Exception
            Call gobjLogging.ErrLog(-1, "ERR", " clsImgDatas.fnDrawImage[" & ex.Message & "]", "")
            Exit Sub
        End Try

    End Sub


    Private Function fnDrawDntBmp(ByRef objDnt As DntData, ByRef grp As Graphics, ByVal intBmpWidth As Integer, ByVal intBmpHeight As Integer, ByVal sngDX As Single, ByVal SngDY As Single, Optional ByVal intPenWidth As Integer = 5, Optional ByVal blnPen As Boolean = False, Optional ByRef pPen As Pen = Nothing, Optional ByRef intSleep As Integer = 0, Optional intRatio As Integer = 100) As Long


        ' Outlines the flagged selections in green first, then walks objDnt.DntDataItems as pen
        ' samples. An item with PenColor 0 lifts the pen; the next colored item starts a stroke,
        ' and each colored item after it draws a segment from the previous point. lngCntInLine
        ' starts at zero, so the very first colored item also starts a stroke. A point is PenX and
        ' PenY times 0.127, plus the offsets times 10: with DefX 5 and PenX 1000, x is 127 + 50 =
        ' 177.
        Dim intHight As Integer
        Dim intWidth As Integer
        Dim pPen1 As Pen

        Dim lngDX As Integer
        Dim lngDY As Integer
        Dim lngCntInLine As Long
        Dim lngCntGoL As Long

        Dim sngPointX As Single = 0
        Dim sngPointY As Single = 0
        Dim objData As clsDntDataItem
        Dim objRecData As clsDataValue

        Dim sngBEx As Single '書き出されたイメージと表示されているイメージの倍率　X
        Dim sngBEy As Single '書き出されたイメージと表示されているイメージの倍率　Y

        Try

            sngBEx = 0.127 '0.127mm
            sngBEy = sngBEx

            sngDX = sngDX * 10
            sngDY = SngDY * 10

            ' Selection bounds are stored at one tenth of the bitmap scale, so a record with DLeft
            ' 12 is outlined from x 120.
            For Each objRecData In mvarHccDataSelects
                If objRecData.DataFlag = 1 Then
                    lngDY = objRecData.DTop * 10
                    lngDX = objRecData.DLeft * 10
                    intWidth = objRecData.DWidth * 10
                    intHight = objRecData.DHight * 10
                    grp.DrawRectangle(Pens.Green, lngDX, lngDY, intWidth, intHight)
                End If
            Next

            lngCntGoL = 0
            For Each objData In objDnt.DntDataItems

                lngCntGoL += 1
                ' intSleep limits how many items are read, and pen-up items count too. With
                ' intSleep 3, items 1 to 3 are handled and the loop stops at the fourth; with 0,
                ' all items are handled.
                If ((lngCntGoL > intSleep) And (intSleep <> 0)) Then
                    Exit For
                Else
                    If objData.PenColor = 0 Then
                        lngCntInLine = 0
                    Else
                        ' Both callers in this class omit blnPen, so each colored item gets a new
                        ' pen from sbSetPenColor. For black, blue and red, sbSetPenColor replaces
                        ' the intPenWidth argument with that color's own width.
                        If blnPen = True Then
                            If pPen Is Nothing Then
                                pPen1 = Pens.Black  '--<20060906>----
                            Else
                                pPen1 = pPen
                            End If
                        Else
                            pPen1 = sbSetPenColor(objData.PenColor, intPenWidth, intRatio)
                        End If

                        lngCntInLine = lngCntInLine + 1
                        If lngCntInLine = 1 Then
                            sngPointX = objData.PenX * sngBEx + sngDX
                            sngPointY = objData.PenY * sngBEy + SngDY
                        Else

                            Dim sngX As Single
                            Dim sngY As Single
                            sngX = objData.PenX * sngBEx + sngDX
                            sngY = objData.PenY * sngBEy + SngDY
                            grp.DrawLine(pPen1, sngPointX, sngPointY, sngX, sngY)
                            sngPointX = sngX
                            sngPointY = sngY
                        End If
                        ' Only pens made by sbSetPenColor are disposed. A pen passed in, or the
                        ' stock Pens.Black, belongs to someone else and must stay usable.
                        If blnPen = False Then pPen1.Dispose()

                    End If

                End If
            Next
        Catch ex As Exception
            Call gobjLogging.ErrLog(-1, "ERR", " clsImgDatas.fnDrawDntBmp[" & ex.Message & "]", "")
            Exit Function
        End Try
    End Function

    '画像をデータ応じて描画する。
    Public Sub fnDrawImageExDb(ByVal objDnt As DntData, ByVal intRatio As Integer, Optional ByVal blnPhotoFrm As Boolean = False, Optional ByVal blnPrt As Boolean = False)

        ' Runs the same pipeline as fnDrawImageEx, with three differences. The stroke widths are
        ' 4, 2 and 1. The photo area is fixed at 9/21 of the page instead of DivisionM /
        ' DivisionD. The strokes are drawn by fnDrawDntBmpExDb, which fills selections and honors
        ' blnPrt.
        Dim intDx As Integer
        Dim intDy As Integer

        Dim intWidth As Integer
        Dim intHeight As Integer
        Dim lngResult As Long
        Dim pPen As Pen
        Dim sngDX As Single = 0
        Dim sngDY As Single = 0
        Dim intPenWidth As Integer

        Try
            Select Case intRatio
                Case Is < 50
                    intPenWidth = 4
                Case 50 To 99
                    intPenWidth = 2
                Case Else
                    intPenWidth = 1
            End Select

            If Not mobjBmpObject Is Nothing Then mobjBmpObject = Nothing

            intWidth = objDnt.DispWidth
            intHeight = objDnt.DispHight

            mobjBmpObject = New Bitmap(intWidth, intHeight)

            Dim graphicsImage As Graphics = Graphics.FromImage(mobjBmpObject)

            If mobjBackGroundTif Is Nothing Then
                graphicsImage.FillRectangle(Brushes.White, 0, 0, intWidth, intHeight)
            Else
                graphicsImage.DrawImage(mobjBackGroundTif, 0, 0, intWidth, intHeight)
            End If

            sngDX = mintDefX
            sngDY = mintDefY

            If objDnt.DntFileName.Length = 0 Then
                mintJpegDrawHight = intHeight
                mintJpegDrawWidth = intWidth
            Else
                Select Case objDnt.PPDir
                    Case enmPaper.enmHol
                        mintJpegDrawHight = intHeight
                        ' For a 1000-wide horizontal page the photo area is 1000 × 9 / 21 = 428.6
                        ' → 429 wide.
                        mintJpegDrawWidth = intWidth * (9 / 21)    '1/2.33
                    Case enmPaper.enmVer
                        mintJpegDrawHight = intHeight * (9 / 21)   '1/2.33
                        mintJpegDrawWidth = intWidth
                End Select
            End If

            If mintJpegDrawHight = 0 Then mintJpegDrawHight = intHeight
            If mintJpegDrawWidth = 0 Then mintJpegDrawWidth = intWidth

            lngResult = fnDrawJpeg(graphicsImage, objDnt.PPDir, mintJpegDrawWidth, mintJpegDrawHight, intDx, intDy, blnPhotoFrm)

            If (objDnt.DntH = 0) Or (objDnt.DntW = 0) Then
            Else
                pPen = Pens.Black
                lngResult = fnDrawDntBmpExDb(objDnt, graphicsImage, intWidth, intHeight, sngDX, sngDY, intPenWidth, , pPen, , blnPrt)
                intDx = mintDefX * 10
                intDy = mintDefY * 10
            End If
            graphicsImage.Dispose()
        Catch ex As Exception
            Call gobjLogging.ErrLog(-1, "ERR", " clsImgDatas.fnDrawImage[" & ex.Message & "]", "")
            Exit Sub
        End Try

    End Sub

    Private Function fnDrawDntBmpExDb(ByRef objDnt As DntData, ByRef grp As Graphics, ByVal intBmpWidth As Integer, ByVal intBmpHeight As Integer, ByVal sngDX As Single, ByVal SngDY As Single, Optional ByVal intPenWidth As Integer = 5, Optional ByVal blnPen As Boolean = False, Optional ByRef pPen As Pen = Nothing, Optional ByRef intSleep As Integer = 0, Optional ByVal blnPrt As Boolean = False) As Long


        ' Walks the strokes the same way as fnDrawDntBmp, with two differences. Selections are
        ' filled half-transparent in SelectColor and outlined in orange-red, or left out entirely
        ' when blnPrt is set. sbSetPenColor is called without a ratio.
        Dim intHight As Integer
        Dim intWidth As Integer
        Dim pPen1 As Pen

        Dim lngDX As Integer
        Dim lngDY As Integer
        Dim lngCntInLine As Long
        Dim lngCntGoL As Long

        Dim sngPointX As Single = 0
        Dim sngPointY As Single = 0
        Dim objData As clsDntDataItem
        Dim objRecData As clsDataValue

        Dim sngBEx As Single '書き出されたイメージと表示されているイメージの倍率　X
        Dim sngBEy As Single '書き出されたイメージと表示されているイメージの倍率　Y

        Try

            sngBEx = 0.127 '0.127mm
            sngBEy = sngBEx

            sngDX = sngDX * 10
            sngDY = SngDY * 10

            For Each objRecData In mvarHccDataSelects
                If objRecData.DataFlag = 1 Then
                    lngDY = objRecData.DTop * 10
                    lngDX = objRecData.DLeft * 10
                    intWidth = objRecData.DWidth * 10
                    intHight = objRecData.DHight * 10
                    ' A brush is made for every flagged record and disposed straight away, whether
                    ' or not it was used.
                    Dim gBrush As New SolidBrush(Color.FromArgb(128, mlngSelColor))
                    'fillrectanle=<塗りつぶし四角形を描画する。>
                    If blnPrt = False Then
                        grp.FillRectangle(gBrush, lngDX, lngDY, intWidth, intHight)
                        grp.DrawRectangle(Pens.OrangeRed, lngDX, lngDY, intWidth, intHight)
                    End If
                    gBrush.Dispose()
                End If
            Next

            lngCntGoL = 0
            For Each objData In objDnt.DntDataItems

                lngCntGoL += 1
                If ((lngCntGoL > intSleep) And (intSleep <> 0)) Then
                    Exit For
                Else
                    If objData.PenColor = 0 Then
                        lngCntInLine = 0
                    Else
                        If blnPen = True Then
                            If pPen Is Nothing Then
                                pPen1 = Pens.Black  '--<20060906>----
                            Else
                                pPen1 = pPen
                            End If
                        Else
                            ' Without a ratio, sbSetPenColor uses its default of 100, so its
                            ' widening for ratios below 50 never applies here.
                            pPen1 = sbSetPenColor(objData.PenColor, intPenWidth)
                        End If

                        lngCntInLine = lngCntInLine + 1
                        If lngCntInLine = 1 Then
                            sngPointX = objData.PenX * sngBEx + sngDX
                            sngPointY = objData.PenY * sngBEy + SngDY
                        Else

                            Dim sngX As Single
                            Dim sngY As Single
                            sngX = objData.PenX * sngBEx + sngDX
                            sngY = objData.PenY * sngBEy + SngDY
                            grp.DrawLine(pPen1, sngPointX, sngPointY, sngX, sngY)
                            sngPointX = sngX
                            sngPointY = sngY
                        End If
                        If blnPen = False Then pPen1.Dispose()

                    End If

                End If
            Next
        Catch ex As Exception
            Call gobjLogging.ErrLog(-1, "ERR", " clsImgDatas.fnDrawDntBmp[" & ex.Message & "]", "")
            Exit Function
        End Try
    End Function

    Public Function fnDrawImageExBe(ByVal strDntFile As String, ByVal intRatio As Integer,
                                    Optional ByVal intDx As Integer = 0, Optional ByVal intDy As Integer = 0,
                                    Optional ByVal blnPhotoFrm As Boolean = False,
                                    Optional ByVal blnPrt As Boolean = False) As Long

        ' Loads the file at strDntFile into a new DntData and renders it like fnDrawImageExDb, but
        ' with strokes offset by intDx and intDy instead of DefX and DefY. Returns 0 when the file
        ' does not exist, leaving BmpObject untouched; 1 after drawing; and -1 when an exception
        ' was logged. The photos get no extra offset, because intDefDx and intDefDy are zero when
        ' passed.
        Dim intDefDx As Integer
        Dim intDefDy As Integer
        Dim intWidth As Integer
        Dim intHeight As Integer
        Dim lngResult As Long
        Dim pPen As Pen
        Dim sngDX As Single = 0
        Dim sngDY As Single = 0
        Dim objDnt As DntData
        Dim intPenWidth As Integer

        Try
            If Not File.Exists(strDntFile) Then
                Return (0)
            End If

            objDnt = New DntData()
            lngResult = objDnt.LoadDntDataFile(strDntFile, False, 0)

            ' Publishes the loaded paper size and direction through the public fields, so callers
            ' can read them after the call.
            Me.PaperSize = objDnt.PPSize
            Me.PaperDir = objDnt.PPDir

            ' Every ratio up to 100 gives a width of 4; only ratios above 100 drop to 1.
            Select Case intRatio
                Case Is < 50
                    intPenWidth = 4
                Case 50 To 100
                    intPenWidth = 4
                Case Else
                    intPenWidth = 1
            End Select

            ' This method disposes the previous bitmap, so a reference obtained earlier from
            ' BmpObject must not be used after the call.
            If Not mobjBmpObject Is Nothing Then
                mobjBmpObject.Dispose()
                mobjBmpObject = Nothing
            End If

            intWidth = objDnt.DispWidth
            intHeight = objDnt.DispHight

            mobjBmpObject = New Bitmap(intWidth, intHeight)

            Dim graphicsImage As Graphics = Graphics.FromImage(mobjBmpObject)

            If mobjBackGroundTif Is Nothing Then
                graphicsImage.FillRectangle(Brushes.White, 0, 0, intWidth, intHeight)
            Else
                graphicsImage.DrawImage(mobjBackGroundTif, 0, 0, intWidth, intHeight)
            End If

            ' Stroke offsets come from the parameters rather than DefX and DefY, and are
            ' multiplied by 10 in fnDrawDntBmpExDb.
            sngDX = intDx
            sngDY = intDy
            If objDnt.DntFileName.Length = 0 Then
                mintJpegDrawHight = intHeight
                mintJpegDrawWidth = intWidth
            Else
                Select Case objDnt.PPDir
                    Case enmPaper.enmHol
                        mintJpegDrawHight = intHeight
                        mintJpegDrawWidth = intWidth * (9 / 21)
                    Case enmPaper.enmVer
                        mintJpegDrawHight = intHeight * (9 / 21)
                        mintJpegDrawWidth = intWidth
                End Select

            End If
            If mintJpegDrawHight = 0 Then mintJpegDrawHight = intHeight
            If mintJpegDrawWidth = 0 Then mintJpegDrawWidth = intWidth

            lngResult = fnDrawJpeg(graphicsImage, objDnt.PPDir, mintJpegDrawWidth, mintJpegDrawHight, intDefDx, intDefDy, blnPhotoFrm)

            If (objDnt.DntH = 0) Or (objDnt.DntW = 0) Then
            Else
                pPen = Pens.Black
                lngResult = fnDrawDntBmpExDb(objDnt, graphicsImage, intWidth, intHeight, sngDX, sngDY, intPenWidth, , pPen, , blnPrt)
                intDefDx = mintDefX * 10
                intDefDy = mintDefY * 10
            End If

            graphicsImage.Dispose()

            objDnt = Nothing

            ' Success is reported whatever value LoadDntDataFile returned.
            lngResult = 1
        Catch ex As Exception
            Call gobjLogging.ErrLog(-1, "ERR", " clsImgDatas.fnDrawImage[" & ex.Message & "]", "")
            Return (-1)
        End Try

        Return (lngResult)

    End Function


    '------------------------------------------------------------------------------
    '機能：    データの描画に必要なペンオブジェクトを返す。
    '引数：    lngPenColor :   ペン色　黒・青・赤
    '          intPenWidth :   省略可　color.whiteを指定する場合に利用する。
    '戻り値：  ペンオブジェクト
    '------------------------------------------------------------------------------
    Private Function sbSetPenColor(ByVal PenColor As Long, Optional ByVal intPenWidth As Integer = 5, Optional ByVal intRatio As Integer = 100) As System.Drawing.Pen

        '-----<ｴﾗｰﾄﾗｯﾌﾟ>-----
        On Error Resume Next
        '-----------------------
        Dim PenSet As System.Drawing.Pen
        ' Builds a new pen, which the caller must dispose. For black, blue and red, the
        ' intPenWidth argument is replaced by that color's width property. Below a ratio of 50, a
        ' black width under 5, or a blue or red width under 4, is raised to 5: blue width 3 at
        ' ratio 40 becomes 5, while width 4 stays 4. Any other PenColor value gets a white pen of
        ' the width passed in.
        Dim objColor As System.Drawing.Color

        Select Case PenColor
            Case enmColor.enmBlack
                objColor = mlngPenBlackColor
                intPenWidth = mlngPenBlackWidth
                If (intRatio < 50 And intPenWidth < 5) Then intPenWidth = 5  '一時的変更
                PenSet = New System.Drawing.Pen(objColor, intPenWidth)
                Return (PenSet)
            Case enmColor.enmBlue
                objColor = mlngPenBlueColor
                intPenWidth = mlngPenBlueWidth
                If (intRatio < 50 And intPenWidth < 4) Then intPenWidth = 5  '一時的変更
                PenSet = New System.Drawing.Pen(objColor, intPenWidth)
                Return (PenSet)
            Case enmColor.enmRed
                objColor = mlngPenRedColor
                intPenWidth = mlngPenRedWidth
                If (intRatio < 50 And intPenWidth < 4) Then intPenWidth = 5   '一時的変更
                PenSet = New System.Drawing.Pen(objColor, intPenWidth)
                Return (PenSet)
        End Select
        PenSet = New System.Drawing.Pen(Color.White, intPenWidth)
        Return (PenSet)

    End Function


#Region "コレクション Add,Remove 等"

    ''' <summary>
    ''' Creates an item keyed by sKey and appends it. An empty key adds it without a key, so it can
    ''' be reached only by position. A key already in the collection makes Collection.Add throw, and
    ''' nothing here catches that. The new item is returned for the caller to fill in.
    ''' </summary>
    Public Function Add(Optional ByRef sKey As String = "") As clsImgData

        '新しいオブジェクトを作成する。
        Dim objNewMember As New clsImgData

        'プロパティをセットする
        objNewMember.key = sKey

        'コレクションに追加する
        If Len(sKey) = 0 Then
            mCol.Add(objNewMember)
        Else
            mCol.Add(objNewMember, sKey)
        End If

        '新しいオブジェクトを返す
        Add = objNewMember
        objNewMember = Nothing
    End Function

    ''' <summary>
    ''' Accepts a 1-based Integer position or a String key, as Collection does; an unknown key or an
    ''' out-of-range position throws.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal vntIndexKey As Object) As clsImgData
        Get
            'デフォルトのプロパティが値 -
            'この配置方法を使ってコレクションを呼び出す
            'ex: objclsImgData.(vntIndexKey).object.property
            Item = mCol(vntIndexKey)
        End Get
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            '使用する要素の数を返す
            Count = mCol.Count
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        'コレクションで For Each を使用
        Return mCol.GetEnumerator()
    End Function

    ''' <summary>
    ''' Removing by position moves every later item down by one.
    ''' </summary>
    Public Sub Remove(ByRef vntIndexKey As Object)
        'キーを使用して
        'コレクションからオブジェクトを削除
        mCol.Remove(vntIndexKey)
    End Sub

#End Region

    ''' <summary>
    ''' Each new instance also replaces the global gobjLogging with a new logger. Its file name is
    ''' the assembly name followed by \DntFile.log, a relative path.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        'コレクションを作成
        mCol = New Collection()
        mvarHccDataSelects = New clsDataValues
        gobjLogging = New clsErrLog()
        gobjLogging.LogFileName = My.Application.Info.AssemblyName & "\DntFile.log"
    End Sub
    ''' <summary>
    ''' Drops the reference to the rendered bitmap, then deletes every file directly inside the
    ''' ImgTmp folder under the user's Pictures folder, leaving subfolders alone. A missing folder
    ''' ends the method, and a file that cannot be deleted is skipped by On Error Resume Next.
    ''' </summary>
    Public Sub sbDeleteTempoImg()
        '==============================================================================
        '機能:  テンポラリイメージファイルを消去
        '引数:  none
        'ﾘﾀｰﾝ:  none
        '==============================================================================
        'ローカル変数定義+初期化
        Dim strTmpFile As String = ""
        '
        '-----<ｴﾗｰﾄﾗｯﾌﾟ>-----
        On Error Resume Next
        mobjBmpObject = Nothing
        Dim strTmpImg As String = My.Computer.FileSystem.SpecialDirectories.MyPictures & "\ImgTmp"
        If IO.Directory.Exists(strTmpImg) = False Then Exit Sub

        'テンポラリイメージファイルを消去する
        For Each strTmpFile In My.Computer.FileSystem.GetFiles(strTmpImg, FileIO.SearchOption.SearchTopLevelOnly, "*.*")
            IO.File.Delete(strTmpFile)
        Next

    End Sub

    ''' <summary>
    ''' New runs the initializer, so mCol, the selection list and the logger exist before any other
    ''' method is called.
    ''' </summary>
    Public Sub New()
        Class_Initialize_Renamed()
    End Sub

#Region "保存 Jpeg Gif Bmp 等"
    ''' <summary>
    ''' Sets each photo's image, the background, the selection list, the collection and gobjLogging
    ''' to Nothing, ignoring errors. After it runs, methods that use mCol or the logger fail.
    ''' </summary>
    Private Sub Class_Terminate_Renamed()
        On Error Resume Next

        Dim objData As clsImgData

        For Each objData In mCol
            objData.ImageJpeg = Nothing
        Next
        mobjBackGroundTif = Nothing

        mvarHccDataSelects = Nothing
        mCol = Nothing
        gobjLogging = Nothing
    End Sub

    ''' <summary>
    ''' Empties mCol but keeps the collection itself, so Add still works afterwards.
    ''' </summary>
    Public Sub DeleteAllCollection()
        fnRemoveMember(mCol)
    End Sub

    ''' <summary>
    ''' Count is read once, when the loop starts, and position 1 is removed that many times, because
    ''' each removal moves the rest down. The return value is always 0.
    ''' </summary>
    Private Function fnRemoveMember(ByRef objCol As Collection) As Integer
        On Error Resume Next
        Dim intI As Short
        fnRemoveMember = 0

        For intI = 1 To objCol.Count
            objCol.Remove(1)
        Next
    End Function

    ''' <summary>
    ''' Returns 0 when nothing has been drawn, 1 after a save, and -1 when SaveImage failed. In the
    ''' failure case the error is logged twice, once in SaveImage and once here.
    ''' </summary>
    Public Function fnSaveImage(ByVal strSaveFileName As String, ByVal intQuality As Integer, Optional ByVal intImgType As enmImgFileType = enmImgFileType.enmJpg) As Long

        '---------------------------------------------------------------------------
        '機能：    描画しているイメージをJpegとして保存
        '引数：    strSaveFileName :   保存するファイル名
        '          intQuality      :   Jpegの品質　1-100
        '履歴: 2006/09/19　描画したビットマップの保存
        '---------------------------------------------------------------------------
        fnSaveImage = 0
        If mobjBmpObject Is Nothing Then Exit Function
        Try
            SaveImage(mobjBmpObject, strSaveFileName, intQuality, intImgType)
            fnSaveImage = 1
        Catch ex As Exception
            Call gobjLogging.ErrLog(-1, "ERR", " clsImgDatas.fnSaveImage[" & ex.Message & "]", "")
            fnSaveImage = -1
        End Try
    End Function
    ''' <summary>
    ''' A Nothing bitmap is a no-op. A failed save is logged and thrown again. Quality applies only
    ''' to JPEG, and any unlisted type is saved as JPEG with the default quality.
    ''' </summary>
    Public Shared Sub SaveImage(ByVal objBmp As Bitmap, ByVal strSaveFileName As String, ByVal intQuality As Integer, Optional ByVal intImgType As enmImgFileType = enmImgFileType.enmJpg)
        If objBmp Is Nothing Then
            Exit Sub
        End If

        Dim ep As EncoderParameters
        Dim qualityParam As EncoderParameter
        Dim jpegEncoder As ImageCodecInfo


        Try

            '種類が Jpeg の場合は jpegで保存
            Select Case intImgType
                Case enmImgFileType.enmJpg
                    'jpegにエンコードするためのパラメータ作成
                    ep = New EncoderParameters(1)
                    ' intQuality goes to the JPEG encoder as it is; the header above expects a
                    ' value from 1 to 100.
                    qualityParam = New EncoderParameter(Encoder.Quality, intQuality)
                    ep.Param(0) = qualityParam
                    'イメージのエンコード情報、コーデックを取得する
                    jpegEncoder = GetEncoderInfo("image/jpeg")
                    'jpegで保存
                    objBmp.Save(strSaveFileName, jpegEncoder, ep)
                Case enmImgFileType.enmBmp
                    objBmp.Save(strSaveFileName, ImageFormat.Bmp)

                Case enmImgFileType.enmGif
                    objBmp.Save(strSaveFileName, ImageFormat.Gif)

                Case enmImgFileType.enmTif
                    objBmp.Save(strSaveFileName, ImageFormat.Tiff)

                Case Else
                    objBmp.Save(strSaveFileName, ImageFormat.Jpeg)
            End Select

        Catch ex As Exception
            Call gobjLogging.ErrLog(-1, "ERR", " clsImgDatas.SaveImage[" & ex.Message & "]", "")
            ' Throw without an argument passes the same exception, with its stack trace, on to the
            ' caller after logging.
            Throw
        End Try
    End Sub
    '-----------------------------------------------------------------------
    '機能:  Formatに該当するコーデックを検索する。
    '引数:  
    '       文字列:画像ファイルフォーマット
    'ﾘﾀｰﾝ:  
    '       Formatに該当するコーデック。存在しない場合にはnullが返る。
    '説明:  インストールされている全てのコーデックから、Formatと同じフォーマット
    '       を持つコーデックを検索する。
    '->適切なコーデックが存在しない場合にはnullを返す。
    '-----------------------------------------------------------------------
    Private Shared Function GetEncoderInfo(ByVal mimeType As String) As ImageCodecInfo
        ' Scans the installed encoders in order and returns the first one whose MimeType equals
        ' the argument, or Nothing if none does.
        Dim objEncoder As ImageCodecInfo

        '-----<ｴﾗｰﾄﾗｯﾌﾟ>-----
        On Error Resume Next
        '-----------------------
        Dim encoders() As ImageCodecInfo

        encoders = ImageCodecInfo.GetImageEncoders()

        For Each objEncoder In encoders
            If objEncoder.MimeType = mimeType Then
                Return objEncoder
            End If
        Next

        Return Nothing
    End Function
#End Region
    '---------------------------------------------------------------------------------------
    '機能:  Jpegの描画位置やサイズを計算する
    '---------------------------------------------------------------------------------------
    Private Sub sbCalcDef(ByVal intBaseWdith As Integer,
                           ByVal intBaseHeight As Integer,
                           ByVal intDrawWdith As Integer,
                           ByVal intDrawHeight As Integer,
                           ByVal intDefX As Integer,
                           ByVal intDefY As Integer,
                           ByRef intResX As Integer,
                           ByRef intResY As Integer)
    End Sub
    ''' <summary>
    ''' Converts an offset measured on the drawn image back to base scale as intDefX × intBaseWidth
    ''' / intDrawWidth, so offset 10 with base 1000 and draw width 500 gives 20. The / operator
    ''' works in floating point, so a zero draw width yields infinity or NaN rather than an
    ''' exception.
    ''' </summary>
    Public Function fnCalcDefX(ByVal intBaseWidth As Integer, ByVal intDrawWidth As Integer, ByVal intDefX As Integer) As Single

        Dim sngTmp As Single = 0
        '-----<ｴﾗｰﾄﾗｯﾌﾟ>-----
        Try
            sngTmp = (intDefX * intBaseWidth) / intDrawWidth
        Catch ex As Exception

        End Try
        Return (sngTmp)
    End Function
    ''' <summary>
    ''' Applies the same conversion to the vertical offset, using heights.
    ''' </summary>
    Public Function fnCalcDefY(ByVal intBaseHeight As Integer, ByVal intDrawHeight As Integer, ByVal intDefY As Integer) As Single

        Dim sngTmp As Single = 0
        '-----<ｴﾗｰﾄﾗｯﾌﾟ>-----
        Try
            sngTmp = (intDefY * intBaseHeight) / intDrawHeight
        Catch ex As Exception

        End Try
        Return (sngTmp)
    End Function

End Class
