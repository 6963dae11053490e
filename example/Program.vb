''' <summary>
''' Draws a DNT page, with any photos given, into a JPEG:
''' MONO_IOMAP=all mono DntExample.exe page.dnt page.jpg [photo ...]
''' </summary>
Module Program
    Sub Main(ByVal args As String())
        Dim objImgs As New clsImgDatas
        Dim objDnt As New DntData
        Console.WriteLine("LoadDntDataFile: " & objDnt.LoadDntDataFile(args(0), False, 0))
        For intI As Integer = 2 To args.Length - 1
            objImgs.Add().ImageJpeg = Image.FromFile(args(intI))
        Next
        objImgs.fnDrawImage(objDnt, 100)
        Console.WriteLine("fnSaveImage: " & objImgs.fnSaveImage(args(1), 90))
    End Sub
End Module
