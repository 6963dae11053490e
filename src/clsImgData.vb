''' <summary>
''' One photo held by clsImgDatas. The draws lay it out into DTop, DLeft, DWidth and DHeight,
''' in bitmap pixels, unless FlotImage keeps the position it already has.
''' </summary>
Public Class clsImgData
    Public Key As String
    Public ImageJpeg As Image
    Public FlotImage As Boolean
    Public DTop As Single
    Public DLeft As Single
    Public DWidth As Single
    Public DHeight As Single
End Class
