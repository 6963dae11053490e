''' <summary>
''' One page of a DNT pen-data file. The file is little-endian: a header of eleven 32-bit
''' integers (Version, DecVersion, FirmVer, Hard, InkID, DotPerInch, PageW, PageH, Rotation,
''' StartPoint, Reserved), then one 12-byte record per point: PenX and PenY as 32-bit floats and
''' PenColor as a 32-bit integer (0 lifts the pen, otherwise enmColor). PageW and PageH are in pen
''' units of 0.0127 mm.
''' </summary>
Public Class DntData
    Public DntDataItems As New clsDntDataItems
    ''' <summary>
    ''' Empty until a load sets it to the file's path.
    ''' </summary>
    Public DntFileName As String = ""
    ''' <summary>
    ''' The page in pen units.
    ''' </summary>
    Public DntW As Integer
    Public DntH As Integer
    ''' <summary>
    ''' The page in whole millimetres.
    ''' </summary>
    Public PaperW As Integer
    Public PaperH As Integer
    ''' <summary>
    ''' The bitmap size, at 0.1 mm a pixel.
    ''' </summary>
    Public DispWidth As Integer
    Public DispHight As Integer
    Public PPDir As enmPaper
    ''' <summary>
    ''' True for enmHol.
    ''' </summary>
    Public PaperDirection As Boolean
    Public PPSize As enmPaperSize = enmPaperSize.enmNon
    Public PaperSize As enmPaperSize = enmPaperSize.enmNon

    ''' <summary>
    ''' Reads the header and, unless blnHeaderOnly, the points: all of them when intMaxPoint is 0,
    ''' else the first intMaxPoint. The points replace those of an earlier load. Returns the number
    ''' of points read, or -1 when the file can't be read.
    ''' </summary>
    Public Function LoadDntDataFile(ByVal strDntFile As String, ByVal blnHeaderOnly As Boolean, ByVal intMaxPoint As Integer) As Long
        Dim objHeader As New clsDntHeaderData
        Dim objItem As clsDntDataItem
        Dim lngCnt As Long = 0

        Try
            Using objReader As New BinaryReader(File.OpenRead(strDntFile))
                With objHeader
                    .Version = objReader.ReadInt32()
                    .DecVersion = objReader.ReadInt32()
                    .FirmVer = objReader.ReadInt32()
                    .Hard = objReader.ReadInt32()
                    .InkID = objReader.ReadInt32()
                    .DotPerInch = objReader.ReadInt32()
                    .PageW = objReader.ReadInt32()
                    .PageH = objReader.ReadInt32()
                    .Rotation = objReader.ReadInt32()
                    .StartPoint = objReader.ReadInt32()
                    .Reserved = objReader.ReadInt32()
                End With

                DntDataItems = New clsDntDataItems
                If Not blnHeaderOnly Then
                    Do While objReader.BaseStream.Length - objReader.BaseStream.Position >= 12
                        If intMaxPoint <> 0 And lngCnt >= intMaxPoint Then Exit Do
                        objItem = DntDataItems.Add()
                        objItem.PenX = objReader.ReadSingle()
                        objItem.PenY = objReader.ReadSingle()
                        objItem.PenColor = objReader.ReadInt32()
                        lngCnt += 1
                    Loop
                End If
            End Using
        Catch ex As Exception
            If Not gobjLogging Is Nothing Then
                gobjLogging.ErrLog(-1, "ERR", " DntData.LoadDntDataFile[" & ex.Message & "]", "")
            End If
            Return (-1)
        End Try

        DntFileName = strDntFile
        DntW = objHeader.PageW
        DntH = objHeader.PageH
        PaperW = CInt(DntW * 0.0127)
        PaperH = CInt(DntH * 0.0127)
        DispWidth = PaperW * 10
        DispHight = PaperH * 10
        If PaperW > PaperH Then PPDir = enmPaper.enmHol Else PPDir = enmPaper.enmVer
        PaperDirection = (PPDir = enmPaper.enmHol)

        Select Case Math.Max(PaperW, PaperH) & "x" & Math.Min(PaperW, PaperH)
            Case "210x148"
                PPSize = enmPaperSize.enmA5
            Case "297x210"
                PPSize = enmPaperSize.enmA4
            Case "257x182"
                PPSize = enmPaperSize.enmB5
            Case "364x257"
                PPSize = enmPaperSize.enmB4
            Case Else
                PPSize = enmPaperSize.enmFree
        End Select
        PaperSize = PPSize

        Return (lngCnt)
    End Function
End Class
