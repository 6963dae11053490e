' Holds a shared logger and enumerations that give fixed integer codes to colours, rotation steps,
' paper orientation and size, and image and file types.
Option Explicit On
Imports System.Drawing.Drawing2D

Public Module modDntFileLib
    Public gobjLogging As clsErrLog

    Public Enum enmColor
        enmBlack = 1
        enmBlue = 2
        enmRed = 3
    End Enum

    Public Enum enmTernImage
        enm0 = 0
        enm90 = 1
        enm180 = 2
        enm270 = 3
        enm360 = 4
    End Enum

    ''' <summary>
    ''' With no explicit values, enmHol is 0 and enmVer is 1.
    ''' </summary>
    Public Enum enmPaper
        enmHol
        enmVer
    End Enum

    ''' <summary>
    ''' enmNon at -1 leaves 0 for enmA5, the first real size.
    ''' </summary>
    Public Enum enmPaperSize
        enmNon = -1
        enmA5 = 0
        enmA4 = 1
        enmB5 = 2
        enmB4 = 3
        enmFree = 4
    End Enum

    Public Enum enmImgFileType
        enmJpg = 0
        enmBmp = 1
        enmGif = 2
        enmTif = 3
        enmPdf = 4
        enmEtc = 5
    End Enum

    ''' <summary>
    ''' enmPdf is 3 here but 4 in enmImgFileType, so always qualify it by its enum.
    ''' </summary>
    Public Enum enmFileType
        enmLog = 0
        enmTxt = 1
        enmDnt = 2
        enmPdf = 3
        enmHcc = 4
        enmImg = 5
        enmExe = 6
        enmMdb = 7
        enmTif = 8
        enmCsv = 9
        enmExcel = 10
    End Enum
End Module
