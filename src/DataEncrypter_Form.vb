Option Explicit On

Imports System.IO
Imports System.Text
Imports System.Security.Cryptography

Partial Public Class DataEncrypter_Form

    ''' <summary>
    ''' Holds the image loaded for the decrypt preview only long enough to copy it into a new
    ''' Bitmap; it is disposed and reset to Nothing right after.
    ''' </summary>
    Dim TmpImage As System.Drawing.Image
    Dim AppVersion As String = "1.0.2"

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#Region " Menu Items"

    ''' <summary>
    ''' Stores the chosen path in TextBox1, which the encrypt handler reads as its input file and
    ''' also uses as the base name of the output bitmap.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        'Select a file to encrypt
        Dim newOpenDialog As New OpenFileDialog
        newOpenDialog.Filter = "All Files (*.*)|*.*"
        newOpenDialog.Title = "Select a file to encrypt"

        If newOpenDialog.ShowDialog = DialogResult.OK Then
            TextBox1.Text = newOpenDialog.FileName
        End If

    End Sub

    ''' <summary>
    ''' One pixel of the output: its position and the three channel values that become its color;
    ''' the channels are Single but hold values from 0 to 255 here.
    ''' </summary>
    Private Structure Img_Point
        Dim drawPoint As System.Drawing.Point
        Dim R As Single
        Dim G As Single
        Dim B As Single
    End Structure

    ''' <summary>
    ''' Channel values split back out of a Win32 color integer by ReverseRGB.
    ''' </summary>
    Private Structure Img_RGB
        Dim R As Single
        Dim G As Single
        Dim B As Single
    End Structure

    ''' <summary>
    ''' Encrypts the chosen file into a square bitmap. The MD5 of the password gives three key
    ''' pixels (positions and colors) plus a marker byte, and the file bytes are XORed with
    ''' distances between the key pixels. They are then packed three per pixel in row-major order
    ''' around the key pixels, and the image is saved as the input path plus ".bmp". Every exit,
    ''' success or error, goes through exit_enc.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click

        ' Positions of the three key pixels; GetNextPoint checks each new position against this
        ' array so data never lands on a key pixel, and unset entries hold the default (0,0).
        Dim AllPoints(2) As System.Drawing.Point
        Dim TextEncoder As New System.Text.UTF7Encoding
        Dim i, ExtraPoints As Integer
        Dim BytesDone, distRedBlue As Integer
        Dim ImgDimension As Integer, ImgDimCount As Long
        Dim distRedGreen, distGreenBlue, StartBytePos As Integer
        Dim percnt, PointIndex As Integer
        Dim CryptKey() As Byte
        Dim FileBytes() As Byte, FileReadSize As Long

        Dim MD5Enc As New System.Security.Cryptography.MD5CryptoServiceProvider
        Dim SideLength As Double
        Dim FileStr As System.IO.FileStream

        Dim newPoint As System.Drawing.Point
        Dim DataPoints() As Img_Point

        Dim xpnt, ypnt As Integer
        Dim newImg As System.Drawing.Bitmap

        Dim fileModPnt As Byte

        Me.Cursor = Cursors.WaitCursor

        ' The decrypt buttons stay disabled while the long synchronous loops below run, and
        ' exit_enc turns them back on.
        Button3.Enabled = False
        Button4.Enabled = False

        If TextBox1.TextLength < 1 Then
            MsgBox("Please select a file to encrypt before continuing...")
            GoTo exit_enc
        End If

        If TextBox2.TextLength < 1 Then
            MsgBox("Please enter a password before continuing...")
            GoTo exit_enc
        End If

        TextBox5.Text = ""
        AddLog("Verifying file...")

        If System.IO.File.Exists(TextBox1.Text) Then
            Try
                FileStr = System.IO.File.OpenRead(TextBox1.Text)
                ' The buffer is sized to the whole file; a single Read call may return fewer
                ' bytes, which the check below treats as a failure.
                ReDim FileBytes(CInt(FileStr.Length - 1))

                FileReadSize = FileStr.Read(FileBytes, 0, CInt(FileStr.Length))

                If FileReadSize <> FileStr.Length Then
                    FileStr.Close()
                    MsgBox("Could not read entire file. Please try again." & vbCrLf & "Missing " & (FileBytes.Length - FileReadSize).ToString & " bytes from file.")
                    GoTo exit_enc
                End If

                FileStr.Close()
            Catch ec As Exception
                If Not FileStr Is Nothing Then FileStr.Close()
                MsgBox("Could not open file for encrypting. The following error occured: " & vbCrLf & ec.Message)
                GoTo exit_enc
            End Try
        Else
            MsgBox("File chosen does not exist. Please try again.")
            GoTo exit_enc
        End If

        AddLog("Size of file is: " & FileReadSize.ToString("#,000") & " bytes")


        ' The password text is encoded and hashed; the decrypt handler repeats exactly this, so
        ' both sides derive the same 16 key bytes, indexed 0 to 15 below.
        CryptKey = MD5Enc.ComputeHash(TextEncoder.GetBytes(TextBox2.Text))

        If CryptKey.Length <> 16 Then
            MsgBox("An error occured when encrypting your password. Please try again")
            GoTo exit_enc
        End If

        AddLog("Encrypting password...")

        '*******************
        'Complex Math Area

        'ImgDimension represents the ImgDimensionXImgDimension pixels the image will be
        ImgDimCount = CInt(FileReadSize / 3) 'ImgDimCount represents bytes in file, every pixle represents 3 bytes, one for R, G, and B. 
        ' CInt rounds to nearest, so when the size is not a multiple of 3 this adds one: 10 bytes
        ' gives 3.33, then 3, then 4; 11 bytes gives 3.67, then 4, then 5. Either way every byte
        ' has a channel.
        If (FileReadSize / 3) <> ImgDimCount Then
            ImgDimCount = ImgDimCount + 1
        End If
        ' DataPoints(0) to DataPoints(2) are the key pixels, and the extra slot covers a pixel
        ' that may hold only the end marker.
        ImgDimCount += 4 'Add a few to represents positions with data, and one for the point that ends it.

        ReDim DataPoints(ImgDimCount - 1)

        SideLength = Math.Sqrt(ImgDimCount) 'This program was designed to allow data to be encrypted in a perfect square.

        ' Looks for the smallest perfect square not below ImgDimCount by trying ImgDimCount, then
        ' +1, +2 and so on until the square root is whole; a count of 10 stops at 16, giving side
        ' 4.
        ExtraPoints = 1
        ImgDimension = CInt(SideLength)
        While SideLength <> ImgDimension
            SideLength = Math.Sqrt(ImgDimCount + ExtraPoints)
            ImgDimension = CInt(SideLength)
            ExtraPoints += 1
        End While

        ' Key pixel coordinates come straight from key bytes (0 to 255), so a side of at least 256
        ' keeps them inside the bitmap; small files still produce a 256x256 image.
        If ImgDimension < 256 Then
            ImgDimension = 256
        End If

        AddLog("Allocating memory...")

        newImg = New System.Drawing.Bitmap(ImgDimension, ImgDimension)

        AddLog("Done.")
        AddLog("Initializing Image...")

        ' Every pixel starts white; the decrypt handler finds the end of the data by scanning
        ' backwards for the last pixel that is neither white nor a key pixel.
        For ypnt = 0 To (ImgDimension - 1)
            For xpnt = 0 To (ImgDimension - 1)
                newImg.SetPixel(xpnt, ypnt, System.Drawing.ColorTranslator.FromWin32(RGB(255, 255, 255)))
            Next
        Next

        AddLog("Done.")

        'Create initial points, encrypting initial password.

        newPoint = New System.Drawing.Point(CryptKey(0), CryptKey(1))
        ' The first key pixel sits exactly at key bytes 0 and 1, with its color from bytes 2 to 4;
        ' decryption checks this color to validate the password.
        AllPoints(0) = newPoint

        DataPoints(0).drawPoint = newPoint
        DataPoints(0).R = CryptKey(2)
        DataPoints(0).G = CryptKey(3)
        DataPoints(0).B = CryptKey(4)

        newPoint = New System.Drawing.Point(CryptKey(5), CryptKey(6))
        ' If the second key pixel collides, GetNextPoint moves it forward in row-major order;
        ' AllPoints(2) is still (0,0) at this moment, so the origin is skipped too.
        newPoint = GetNextPoint(newPoint, AllPoints, ImgDimension, ImgDimension)
        AllPoints(1) = newPoint

        DataPoints(1).drawPoint = newPoint
        DataPoints(1).R = CryptKey(7)
        DataPoints(1).G = CryptKey(8)
        DataPoints(1).B = CryptKey(9)

        newPoint = New System.Drawing.Point(CryptKey(10), CryptKey(11))
        newPoint = GetNextPoint(newPoint, AllPoints, ImgDimension, ImgDimension)
        AllPoints(2) = newPoint

        DataPoints(2).drawPoint = newPoint
        DataPoints(2).R = CryptKey(12)
        DataPoints(2).G = CryptKey(13)
        DataPoints(2).B = CryptKey(14)

        ' Key byte 15 marks where the file data ends: it is written into the first channel after
        ' the last data byte.
        fileModPnt = CryptKey(15)

        AddLog("Generating Encryption keys...")

        ' These three rounded distances, converted with CByte, are the XOR masks for the red,
        ' green and blue channels of every data pixel.
        distRedGreen = GetDistanceBetweenPoints(DataPoints(0).drawPoint, DataPoints(1).drawPoint) 'distance between red point and green point. 
        distRedBlue = GetDistanceBetweenPoints(DataPoints(0).drawPoint, DataPoints(2).drawPoint) 'distance between red point and blue point. 
        distGreenBlue = GetDistanceBetweenPoints(DataPoints(1).drawPoint, DataPoints(2).drawPoint) 'distance between green point and blue point.
        ' Data is read from this offset and wraps to offset 0, so the pixels hold the file
        ' rotated: 10 bytes with offset 4 are stored as bytes 4 to 9, then 0 to 3. The clamp keeps
        ' the offset inside the file.
        StartBytePos = distRedBlue 'use position from end of file data as the start to skew the initial points.

        If StartBytePos >= FileReadSize Then
            StartBytePos = CInt(FileReadSize - 1)
        End If


        BytesDone = 0
        percnt = 10
        PointIndex = 3

        ' Data pixels start at the top-left corner and move row by row, and GetNextPoint pushes
        ' past any key pixel.
        newPoint = New System.Drawing.Point(0, 0)

        Dim FileBytePos As Integer = StartBytePos

        AddLog("Starting data plots...")


        ' Each pass fills one pixel with up to three file bytes. When the bytes run out inside a
        ' pixel, the first empty channel gets the marker, BytesDone goes one past the file size,
        ' and any later channel gets 255.
        While BytesDone < FileReadSize

            newPoint = GetNextPoint(newPoint, AllPoints, ImgDimension, ImgDimension)

            DataPoints(PointIndex).drawPoint = newPoint

            'Begin skewing data by using the computed distances only after the second time a point is found out of an array of 3. 
            DataPoints(PointIndex).R = SkewValue(FileBytes(FileBytePos), CByte(distRedGreen))
            BytesDone += 1
            FileBytePos += 1

            ' Wraps back to the start of the file after its last byte, completing the rotation
            ' begun at StartBytePos.
            If FileBytePos >= FileReadSize Then
                FileBytePos = 0
            End If

            If BytesDone < FileReadSize Then
                DataPoints(PointIndex).G = SkewValue(FileBytes(FileBytePos), CByte(distRedBlue))
                BytesDone += 1
                FileBytePos += 1

                If FileBytePos >= FileReadSize Then
                    FileBytePos = 0
                End If
            Else
                ' A 10-byte file fills three pixels; the fourth gets one byte in red, the marker
                ' in green and 255 in blue.
                If BytesDone = FileReadSize Then 'Load mod point.
                    DataPoints(PointIndex).G = fileModPnt
                    BytesDone += 1
                Else
                    DataPoints(PointIndex).G = 255
                End If
            End If

            If BytesDone < FileReadSize Then
                DataPoints(PointIndex).B = SkewValue(FileBytes(FileBytePos), CByte(distGreenBlue))
                BytesDone += 1
                FileBytePos += 1

                If FileBytePos >= FileReadSize Then
                    FileBytePos = 0
                End If
            Else
                ' An 11-byte file gets two bytes in the fourth pixel, with the marker in blue.
                If BytesDone = FileReadSize Then
                    DataPoints(PointIndex).B = fileModPnt
                    BytesDone += 1
                Else
                    DataPoints(PointIndex).B = 255
                End If
            End If

            ' Logs each 10 percent step at most once.
            If (BytesDone > 0 And FileReadSize > 0) Then
                If (((BytesDone / FileReadSize) * 100) >= percnt And percnt <= 100) Then
                    AddLog(percnt & "% Complete...")
                    percnt += 10
                End If
            End If


            PointIndex += 1

            ' DataPoints has ImgDimCount entries; running past that with bytes still left aborts
            ' instead of writing outside the array.
            If PointIndex >= ImgDimCount And BytesDone < FileReadSize Then
                MsgBox("Error: exceeded expected points count. Please try again")
                GoTo exit_enc
            End If


            ' Advances the scan one pixel in row-major order; the last-row check runs before Y is
            ' incremented, so running off the bottom-right corner aborts instead of leaving the
            ' bitmap.
            If newPoint.X = (ImgDimension - 1) Then
                newPoint.X = 0
                If newPoint.Y = (ImgDimension - 1) Then
                    MsgBox("Could not encrypt image properly - image size is too small. Please try again.")
                    GoTo exit_enc
                End If
                newPoint.Y = newPoint.Y + 1
            Else
                newPoint.X = newPoint.X + 1
            End If

        End While

        percnt = 10

        AddLog("Done.")

        ' BytesDone equals the file size only when the last byte landed in a blue channel, leaving
        ' no room for the marker. A 9-byte file fills three pixels exactly, so a fourth is added
        ' with the marker in red and 255 in green and blue.
        If BytesDone = FileReadSize Then
            ' Resizes to exactly PointIndex+1 entries so the marker pixel has a slot; the drawing
            ' loop below counts by PointIndex, not by the array length.
            ReDim Preserve DataPoints(0 To (PointIndex))
            ' newPoint was already advanced past the last data pixel, so the marker pixel lands
            ' right after it, skipping key pixels.
            DataPoints(PointIndex).drawPoint = GetNextPoint(newPoint, AllPoints, ImgDimension, ImgDimension)
            DataPoints(PointIndex).R = fileModPnt
            DataPoints(PointIndex).G = 255
            DataPoints(PointIndex).B = 255
            PointIndex += 1
        End If

        'Add points to image
        AddLog("Drawing points to image...")
        For i = 0 To (PointIndex - 1)
            ' RGB packs red into the low byte, which is the Win32 order FromWin32 expects;
            ' ReverseRGB undoes this packing on decrypt.
            newImg.SetPixel(DataPoints(i).drawPoint.X, DataPoints(i).drawPoint.Y, System.Drawing.ColorTranslator.FromWin32(RGB(CInt(DataPoints(i).R), CInt(DataPoints(i).G), CInt(DataPoints(i).B))))

            If (i > 0 And PointIndex > 0) Then
                If ((CInt((i / PointIndex) * 100)) >= percnt And percnt <= 100) Then
                    AddLog(percnt & "% Complete...")
                    percnt += 10
                End If
            End If
        Next

        AddLog("Done.")

        PictureBox1.Image = Nothing
        PictureBox1.Image = newImg
        PictureBox1.Update()

        AddLog("Saving Image...")

        Try
            ' The output name is the input path with ".bmp" appended; BMP keeps pixels exact,
            ' which decryption needs because it compares and XORs exact channel values.
            newImg.Save(TextBox1.Text & ".bmp", System.Drawing.Imaging.ImageFormat.Bmp)
            MsgBox("Image saved successfully as: " & TextBox1.Text & ".bmp")
        Catch ecp As Exception
            MsgBox("Could not save image. The following error occured: " & ecp.Message)
            GoTo exit_enc
        End Try

        AddLog("Image Saved.")

        TextBox1.Text = ""

' Reached on success and on every error, so the password box is always cleared and the decrypt
' buttons re-enabled.
exit_enc:

        AddLog("Freeing Memory...")

        FileBytes = Nothing
        CryptKey = Nothing
        newImg = Nothing

        Me.Cursor = Cursors.Default

        TextBox2.Text = ""
        Button3.Enabled = True
        Button4.Enabled = True

        AddLog("Encryption complete.")

    End Sub

    ''' <summary>
    ''' Returns CurrPoint, or the first later pixel in row-major order that is not in PointsArray,
    ''' which is only read here. With (5,5) taken, (5,5) gives (6,5); with (MaxX-1,5) taken, it
    ''' gives (0,6). If the bottom-right corner is still taken, it shows a message and returns that
    ''' occupied point.
    ''' </summary>
    Private Function GetNextPoint(ByVal CurrPoint As System.Drawing.Point, ByRef PointsArray() As System.Drawing.Point, ByVal MaxX As Integer, ByVal MaxY As Integer) As Point

        Dim retPoint As Point

        retPoint = CurrPoint

        While (Array.IndexOf(PointsArray, retPoint) > -1)
            If (retPoint.X >= (MaxX - 1)) Then
                retPoint.X = 0
                If (retPoint.Y >= (MaxY - 1)) Then
                    MsgBox("Miscalculated Image Dimensions. Will not encrypt/decrypt properly. Possible a different password will work.")
                    Exit While
                End If
                retPoint.Y = retPoint.Y + 1
            Else
                retPoint.X = retPoint.X + 1
            End If
        End While

        Return retPoint

    End Function

    ''' <summary>
    ''' Euclidean distance, rounded by CInt to the nearest integer with ties to even: (0,0) to (3,4)
    ''' gives 5, and (0,0) to (1,1) gives 1.414, which rounds to 1.
    ''' </summary>
    Private Function GetDistanceBetweenPoints(ByVal Point1 As Point, ByVal Point2 As Point) As Integer

        Return CInt(Math.Sqrt((Math.Pow((Point2.X - Point1.X), 2) + Math.Pow((Point2.Y - Point1.Y), 2))))

    End Function

    ''' <summary>
    ''' XOR with the mask; applying the same mask again restores the byte, so the decrypt side uses
    ''' the same operation.
    ''' </summary>
    Private Function SkewValue(ByVal IntVal As Byte, ByVal SkewVal As Byte) As Byte

        Return IntVal Xor SkewVal

    End Function

    ''' <summary>
    ''' Inverse of SkewValue; XOR is its own inverse, so the same distance mask returns the original
    ''' byte.
    ''' </summary>
    Private Function RevSkewValue(ByVal IntVal As Byte, ByVal SkewVal As Byte) As Byte

        Return IntVal Xor SkewVal

    End Function


    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click

        'Select a file to decrypt
        Dim newOpenDialog As New OpenFileDialog
        newOpenDialog.Filter = "BMP Files (*.bmp)|*.bmp|All Files (*.*)|*.*"
        newOpenDialog.Title = "Select a file to decrypt"

        If newOpenDialog.ShowDialog = DialogResult.OK Then
            TextBox3.Text = newOpenDialog.FileName
            Try
                PictureBox1.Image = Nothing
                ' Image.FromFile keeps the file open while the image lives, so the preview shows a
                ' copy and the loaded image is disposed right away.
                TmpImage = System.Drawing.Image.FromFile(TextBox3.Text)
                PictureBox1.Image = New System.Drawing.Bitmap(TmpImage)
                PictureBox1.Update()
                TmpImage.Dispose()
                TmpImage = Nothing
            Catch ec As Exception
                MsgBox("Could not load encrypted BMP image. The following error occured:" & vbCrLf & ec.Message)
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Decrypts a bitmap made by the encrypt handler. It rebuilds the key pixels from the password
    ''' and checks their colors, then locates the last data pixel and the marker to work out the
    ''' file size. It then reads the pixels in the same row-major order, undoes the XOR and the
    ''' rotation, and asks where to save.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click

        Dim AllPoints(2) As System.Drawing.Point
        Dim TextEncoder As New System.Text.UTF7Encoding
        Dim i, j, StartBytePos, FileBytePos As Integer
        Dim BytesDone As Integer
        Dim ImgDimension As Integer
        Dim distRedGreen, distGreenBlue, distRedBlue As Integer
        Dim percnt As Integer
        Dim CryptKey() As Byte
        Dim FileBytes() As Byte


        Dim MD5Enc As New System.Security.Cryptography.MD5CryptoServiceProvider

        Dim newPoint As System.Drawing.Point

        Dim DataPoints() As Img_Point

        Dim FileDataEndPoint, TotalFileBytes As Long
        Dim newImg As System.Drawing.Bitmap
        Dim strFileName As String


        Dim fileModPnt As Byte
        Dim ModPntInBlue As Boolean

        Dim pColor As System.Drawing.Color
        Dim pRGB As Img_RGB

        Dim ModPntInRed, ModPntInGreen, bSkip As Boolean

        Me.Cursor = Cursors.WaitCursor

        If TextBox3.TextLength < 1 Then
            MsgBox("Please select a file to decrypt before continuing...")
            GoTo exit_dec
        End If

        If TextBox4.TextLength < 1 Then
            MsgBox("Please the file password before continuing...")
            GoTo exit_dec
        End If

        TextBox5.Text = ""
        AddLog("Verifying File...")
        If System.IO.File.Exists(TextBox3.Text) Then
            Try
                AddLog("Verified.")
                AddLog("Opening File...")
                newImg = System.Drawing.Image.FromFile(TextBox3.Text)
                AddLog("Opened.")
            Catch ec As Exception
                MsgBox("Could not open file for decrypting. The following error occured: " & vbCrLf & ec.Message)
                GoTo exit_dec
            End Try
        Else
            MsgBox("File chosen does not exist. Please try again.")
            GoTo exit_dec
        End If

        ImgDimension = newImg.Size.Width

        ' The encoder only makes square images with a side of at least 256.
        If ImgDimension < 255 Or newImg.Size.Height <> ImgDimension Then
            MsgBox("Error: This is not a valid encrypted bitmap. Invalid bitmap size.")
            GoTo exit_dec
        End If

        AddLog("Valid File Size.")

        AddLog("Encrypting Password...")

        CryptKey = MD5Enc.ComputeHash(TextEncoder.GetBytes(TextBox4.Text))

        If CryptKey.Length <> 16 Then
            MsgBox("An error occured when encrypting your password. Please try again")
            GoTo exit_dec
        End If

        Dim CryptoKeyRedColor, CryptoKeyGreenColor, CryptoKeyBlueColor As Integer

        ' Expected colors of the three key pixels, packed the same way the encoder drew them.
        CryptoKeyRedColor = RGB(CryptKey(2), CryptKey(3), CryptKey(4))
        CryptoKeyGreenColor = RGB(CryptKey(7), CryptKey(8), CryptKey(9))
        CryptoKeyBlueColor = RGB(CryptKey(12), CryptKey(13), CryptKey(14))

        ReDim DataPoints(2)

        ' Key positions are rebuilt exactly as in the encrypt handler, including the GetNextPoint
        ' collision steps; these depend on the side length, which is the same here.
        newPoint = New System.Drawing.Point(CryptKey(0), CryptKey(1))
        AllPoints(0) = newPoint

        DataPoints(0).drawPoint = newPoint

        newPoint = New System.Drawing.Point(CryptKey(5), CryptKey(6))
        newPoint = GetNextPoint(newPoint, AllPoints, ImgDimension, ImgDimension)
        AllPoints(1) = newPoint

        DataPoints(1).drawPoint = newPoint

        newPoint = New System.Drawing.Point(CryptKey(10), CryptKey(11))
        newPoint = GetNextPoint(newPoint, AllPoints, ImgDimension, ImgDimension)
        AllPoints(2) = newPoint

        DataPoints(2).drawPoint = newPoint

        fileModPnt = CryptKey(15)

        AddLog("Validating Password...")

        Dim cntPntsVal As Integer = 0

        pColor = newImg.GetPixel(DataPoints(0).drawPoint.X, DataPoints(0).drawPoint.Y)
        If pColor.Equals(System.Drawing.ColorTranslator.FromWin32(CryptoKeyRedColor)) Then
            cntPntsVal = cntPntsVal + 1
        End If

        pColor = newImg.GetPixel(DataPoints(1).drawPoint.X, DataPoints(1).drawPoint.Y)
        If pColor.Equals(System.Drawing.ColorTranslator.FromWin32(CryptoKeyGreenColor)) Then
            cntPntsVal = cntPntsVal + 1
        End If

        pColor = newImg.GetPixel(DataPoints(2).drawPoint.X, DataPoints(2).drawPoint.Y)
        If pColor.Equals(System.Drawing.ColorTranslator.FromWin32(CryptoKeyBlueColor)) Then
            cntPntsVal = cntPntsVal + 1
        End If

        ' All three key colors must match; a different password gives a different hash and thus
        ' different positions and colors.
        If (cntPntsVal < 3) Then
            MsgBox("Invalid Decrypt Password. Please try again.")
            GoTo exit_dec
        End If

        ' Scans backwards from the bottom-right corner for the last non-white, non-key pixel. When
        ' the inner For finishes without Exit For, i ends at -1, so i >= 0 means a pixel was found
        ' and j holds its row.
        For j = (ImgDimension - 1) To 0 Step -1 'Find the last line of drawn points

            For i = (ImgDimension - 1) To 0 Step -1
                If (Array.IndexOf(AllPoints, New System.Drawing.Point(i, j)) < 0 AndAlso System.Drawing.ColorTranslator.ToWin32(newImg.GetPixel(i, j)) <> RGB(255, 255, 255)) Then 'when the last drawn data point (not a key point) is hit, pxl pos found
                    Exit For
                End If
            Next
            If i >= 0 Then Exit For
        Next

        ' Simplifies to j*ImgDimension + i, the zero-based row-major index of that pixel; side 256
        ' with the pixel at (3,1) gives 259.
        FileDataEndPoint = (((ImgDimension) * (j + 1)) - (ImgDimension - i))

        Dim KeyPointsBefore As Integer = 0
        Dim UnusedBytes As Integer = 0

        ' Key pixels before the last data pixel take up scan positions but hold no data, so they
        ' are counted and subtracted; after that, FileDataEndPoint is the number of data pixels
        ' minus one.
        For pnt_Tst As Integer = 0 To 2
            If (DataPoints(pnt_Tst).drawPoint.Y < j) Then
                KeyPointsBefore += 1
            ElseIf (DataPoints(pnt_Tst).drawPoint.Y = j AndAlso DataPoints(pnt_Tst).drawPoint.X <= i) Then
                KeyPointsBefore += 1
            End If
        Next

        FileDataEndPoint = FileDataEndPoint - KeyPointsBefore

        ' The marker is in the last filled channel of the last pixel, so blue is tested first,
        ' then green, then red; an earlier channel whose data byte happens to equal the marker is
        ' not taken for it.
        pColor = newImg.GetPixel(i, j)
        pRGB = ReverseRGB(System.Drawing.ColorTranslator.ToWin32(pColor))
        ModPntInRed = False
        ModPntInGreen = False
        ModPntInBlue = False

        ' Marker in blue: every data pixel counts, and the last one holds two bytes; 4 data pixels
        ' give 4*3-1 = 11 bytes.
        If pRGB.B = fileModPnt Then
            ModPntInBlue = True
            UnusedBytes = 1
            FileDataEndPoint = FileDataEndPoint + 1
        ElseIf pRGB.G = fileModPnt Then
            ModPntInGreen = True
            UnusedBytes = 2
            FileDataEndPoint = FileDataEndPoint + 1
        ElseIf pRGB.R = fileModPnt Then
            ModPntInRed = True
            UnusedBytes = 0
        Else
            MsgBox("Invalid Decrypt Password. Please try again.")
            GoTo exit_dec
        End If

        AddLog("Password Valid.")

        TotalFileBytes = ((FileDataEndPoint * 3) - UnusedBytes)

        distRedGreen = GetDistanceBetweenPoints(DataPoints(0).drawPoint, DataPoints(1).drawPoint) 'distance between red point and green point. 
        distRedBlue = GetDistanceBetweenPoints(DataPoints(0).drawPoint, DataPoints(2).drawPoint) 'distance between red point and blue point. 
        distGreenBlue = GetDistanceBetweenPoints(DataPoints(1).drawPoint, DataPoints(2).drawPoint) 'distance between green point and blue point.

        ' Same start offset and clamp as the encoder; because TotalFileBytes equals the original
        ' size, the rotation is undone exactly.
        StartBytePos = distRedBlue

        If StartBytePos >= TotalFileBytes Then
            StartBytePos = CInt(TotalFileBytes - 1)
        End If

        ReDim FileBytes((TotalFileBytes - 1))

        BytesDone = 0

        FileBytePos = StartBytePos

        percnt = 10

        newPoint = New System.Drawing.Point(0, 0)

        AddLog("Decrypting Data...")

        ' Mirrors the encoder's loop, taking up to three bytes per pixel. bSkip turns on when the
        ' scan reaches the marker channel of the last pixel and blocks every later channel read.
        While BytesDone < TotalFileBytes

            newPoint = GetNextPoint(newPoint, AllPoints, ImgDimension, ImgDimension)

            If bSkip <> True Then
                If newPoint.Y = j And newPoint.X = i And ModPntInRed = True Then
                    bSkip = True
                Else

                    ' Splits the pixel color, unmasks red with the same distance as the encoder,
                    ' and stores the byte at the rotating position.
                    FileBytes(FileBytePos) = RevSkewValue(CByte(ReverseRGB(System.Drawing.ColorTranslator.ToWin32(newImg.GetPixel(newPoint.X, newPoint.Y))).R), CByte(distRedGreen))
                    BytesDone = BytesDone + 1
                    FileBytePos = FileBytePos + 1
                    If FileBytePos >= TotalFileBytes Then
                        FileBytePos = 0
                    End If

                End If

            End If


            If bSkip <> True Then
                If newPoint.Y = j And newPoint.X = i And ModPntInGreen = True Then
                    bSkip = True
                Else


                    FileBytes(FileBytePos) = RevSkewValue(CByte(ReverseRGB(System.Drawing.ColorTranslator.ToWin32(newImg.GetPixel(newPoint.X, newPoint.Y))).G), CByte(distRedBlue))
                    BytesDone = BytesDone + 1
                    FileBytePos = FileBytePos + 1

                    If FileBytePos >= TotalFileBytes Then
                        FileBytePos = 0
                    End If

                End If

            End If

            If bSkip <> True Then

                If newPoint.Y = j And newPoint.X = i And ModPntInBlue = True Then
                    bSkip = True
                Else


                    FileBytes(FileBytePos) = RevSkewValue(CByte(ReverseRGB(System.Drawing.ColorTranslator.ToWin32(newImg.GetPixel(newPoint.X, newPoint.Y))).B), CByte(distGreenBlue))
                    BytesDone = BytesDone + 1
                    FileBytePos = FileBytePos + 1

                    If FileBytePos >= TotalFileBytes Then
                        FileBytePos = 0
                    End If

                End If

            End If

            If (BytesDone > 0 And TotalFileBytes > 0) Then
                If (((BytesDone / TotalFileBytes) * 100) >= percnt And percnt <= 100) Then
                    AddLog(percnt & "% Complete...")
                    percnt = percnt + 10
                End If
            End If


            ' Same row-major advance as the encoder; it aborts only at the bottom-right corner
            ' with bytes still missing.
            If newPoint.X = (ImgDimension - 1) Then
                If newPoint.Y = (ImgDimension - 1) And BytesDone < TotalFileBytes Then
                    MsgBox("Reached end of image before reaching end of file. Bad encrypted image.")
                    GoTo exit_dec
                End If
                newPoint.X = 0
                newPoint.Y = newPoint.Y + 1
            Else
                newPoint.X = newPoint.X + 1
            End If

        End While

        AddLog("Done.")
        AddLog("Saving File...")

        Dim newSaveDialog As New SaveFileDialog

        ' Proposes the original file name by dropping a trailing ".bmp".
        newSaveDialog.FileName = CStr(IIf(TextBox3.Text.ToLower.EndsWith(".bmp"), TextBox3.Text.Substring(0, (TextBox3.TextLength - 4)), TextBox3.Text))
        newSaveDialog.Filter = "Any File (*.*)|*.*"
        newSaveDialog.Title = "Save File as..."

        If newSaveDialog.ShowDialog(Me) = DialogResult.OK Then
            strFileName = newSaveDialog.FileName

            Try
                ' File.OpenWrite does not truncate an existing file, so deleting it first keeps
                ' leftover bytes from a longer old file out of the result.
                If System.IO.File.Exists(strFileName) Then
                    System.IO.File.Delete(strFileName)
                End If

                Using newFI As System.IO.FileStream = System.IO.File.OpenWrite(strFileName)

                    newFI.Write(FileBytes, 0, CInt(TotalFileBytes))

                End Using

            Catch ec As Exception
                MsgBox("Could not save file. The following error occured: " & ec.Message)
                GoTo exit_dec
            End Try

            AddLog("File Saved.")
        End If

        TextBox3.Text = ""

' Always reached; disposing the loaded bitmap releases the hold Image.FromFile keeps on the file,
' and the preview image is disposed and cleared too.
exit_dec:
        AddLog("Freeing Memory...")

        FileBytes = Nothing
        CryptKey = Nothing

        Try
            If newImg Is Nothing = False Then newImg.Dispose()
        Catch
        End Try

        newImg = Nothing

        Try
            If PictureBox1.Image Is Nothing = False Then
                PictureBox1.Image.Dispose()
            End If
        Catch
        End Try

        PictureBox1.Image = Nothing


        Me.Cursor = Cursors.Default

        TextBox4.Text = ""

        AddLog("Decryption Complete.")

    End Sub

    ''' <summary>
    ''' Splits a Win32 color integer (red + green*256 + blue*65536) back into channels by integer
    ''' division; 1971210 gives blue 30, green 20 and red 10.
    ''' </summary>
    Private Function ReverseRGB(ByVal RGBInt As Integer) As Img_RGB

        Dim retVal As Img_RGB

        retVal.B = (RGBInt \ 65536)
        retVal.G = CLng(RGBInt - (retVal.B * 65536)) \ 256
        retVal.R = RGBInt - (retVal.B * 65536) - (retVal.G * 256)

        Return retVal

    End Function

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        Dim aboutStr As String

        aboutStr = "Data Scrambler is FREEWARE" & vbCrLf
        aboutStr = aboutStr & "Version: " & AppVersion & vbCrLf & vbCrLf
        aboutStr = aboutStr & "Copyright 2005 Sample Developer" & vbCrLf
        aboutStr = aboutStr & "www.sampledeveloper.example"

        MsgBox(aboutStr, MsgBoxStyle.Information, "About Data Scrambler")
    End Sub

#End Region

#Region " Events "

    ''' <summary>
    ''' Makes Enter in the encrypt password box run encryption.
    ''' </summary>
    Private Sub TextBox2_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox2.GotFocus

        AcceptButton = Button2

    End Sub


    ''' <summary>
    ''' Makes Enter in the decrypt password box run decryption.
    ''' </summary>
    Private Sub TextBox4_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox4.GotFocus

        AcceptButton = Button4

    End Sub

#End Region

    ''' <summary>
    ''' Adds a timestamp, separates entries with a line break, and repaints the box at once; the
    ''' encrypt and decrypt loops run on the UI thread without yielding, so the log would otherwise
    ''' not show until they finish.
    ''' </summary>
    Private Sub AddLog(ByVal MessageText As String)

        MessageText = Now.ToString("MM/dd/yyyy HH:mm") & ": " & MessageText
        If TextBox5.TextLength > 0 Then
            TextBox5.AppendText(vbCrLf)
        End If
        TextBox5.AppendText(MessageText)
        TextBox5.Refresh()
        TextBox5.ScrollToCaret()

    End Sub

End Class
