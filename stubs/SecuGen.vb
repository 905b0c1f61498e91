' Stand-in for the fingerprint sensor and its SDK, which are not to be had here: only the members
' Form1 calls. The finger on the sensor is the picture in finger.bmp in the current folder (no
' file: no finger). Templates come from the picture's own pixels and are matched by how alike
' they are against the security level asked.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Runtime.InteropServices

Namespace SecuGen.FDxSDKPro.Windows

    Public Enum SGFPMSecurityLevel
        LOWEST
        LOWER
        LOW
        BELOW_NORMAL
        NORMAL
        ABOVE_NORMAL
        HIGH
        HIGHER
        HIGHEST
    End Enum

    Public Class SGFingerPrintManager
        Public Const ERROR_NONE As Integer = 0
        Public Const ERROR_DEVICE_NOT_OPEN As Integer = 1
        Public Const ERROR_NO_FINGER As Integer = 2
        Public Const FINGER_PICTURE_FILE As String = "finger.bmp"

        Private Const IMAGE_WIDTH As Integer = 260
        Private Const IMAGE_HEIGHT As Integer = 300
        Private Const TEMPLATE_COLS As Integer = 16
        Private Const TEMPLATE_ROWS As Integer = 32

        Private m_Open As Boolean

        Public Function Init(ByVal deviceName As Integer) As Integer
            Return ERROR_NONE
        End Function

        Public Function OpenDevice(ByVal port As Integer) As Integer
            m_Open = True
            Return ERROR_NONE
        End Function

        Public Function GetDeviceInfo(ByRef imageWidth As Integer, ByRef imageHeight As Integer) As Integer
            imageWidth = IMAGE_WIDTH
            imageHeight = IMAGE_HEIGHT
            Return ERROR_NONE
        End Function

        ''' <summary>Fills image (width * height bytes, one grey level a pixel) from the sensor.</summary>
        Public Function GetImage(ByVal image() As Byte) As Integer
            If Not m_Open Then Return ERROR_DEVICE_NOT_OPEN
            If Not File.Exists(FINGER_PICTURE_FILE) Then Return ERROR_NO_FINGER
            Try
                Using stream As New MemoryStream(File.ReadAllBytes(FINGER_PICTURE_FILE)),
                      picture As New Bitmap(stream),
                      scaled As New Bitmap(IMAGE_WIDTH, IMAGE_HEIGHT, PixelFormat.Format32bppArgb)
                    Using g As Graphics = Graphics.FromImage(scaled)
                        g.DrawImage(picture, 0, 0, IMAGE_WIDTH, IMAGE_HEIGHT)
                    End Using
                    Dim data As BitmapData = scaled.LockBits(New Rectangle(0, 0, IMAGE_WIDTH, IMAGE_HEIGHT), ImageLockMode.ReadOnly, PixelFormat.Format32bppArgb)
                    Dim pixels(data.Stride * IMAGE_HEIGHT - 1) As Byte
                    Marshal.Copy(data.Scan0, pixels, 0, pixels.Length)
                    scaled.UnlockBits(data)
                    For y As Integer = 0 To IMAGE_HEIGHT - 1
                        For x As Integer = 0 To IMAGE_WIDTH - 1
                            Dim p As Integer = y * data.Stride + x * 4
                            image(y * IMAGE_WIDTH + x) = CByte((CInt(pixels(p)) + pixels(p + 1) + pixels(p + 2)) \ 3)
                        Next
                    Next
                End Using
            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is ArgumentException
                Return ERROR_NO_FINGER
            End Try
            Return ERROR_NONE
        End Function

        ''' <summary>0 to 100 from the contrast of the picture: a blank picture gives 0.</summary>
        Public Function GetImageQuality(ByVal width As Integer, ByVal height As Integer, ByVal image() As Byte, ByRef quality As Integer) As Integer
            Dim sum As Double = 0
            Dim sumSquares As Double = 0
            Dim count As Integer = width * height
            For i As Integer = 0 To count - 1
                sum += image(i)
                sumSquares += CDbl(image(i)) * image(i)
            Next
            Dim mean As Double = sum / count
            Dim deviation As Double = Math.Sqrt(Math.Max(0, sumSquares / count - mean * mean))
            quality = CInt(Math.Min(100, deviation * 100 / 64))
            Return ERROR_NONE
        End Function

        ''' <summary>The mean grey level of each of 16 x 32 areas of the picture: 512 bytes.</summary>
        Public Function CreateTemplate(ByVal image() As Byte, ByVal template() As Byte) As Integer
            For row As Integer = 0 To TEMPLATE_ROWS - 1
                For col As Integer = 0 To TEMPLATE_COLS - 1
                    Dim x0 As Integer = col * IMAGE_WIDTH \ TEMPLATE_COLS
                    Dim x1 As Integer = (col + 1) * IMAGE_WIDTH \ TEMPLATE_COLS
                    Dim y0 As Integer = row * IMAGE_HEIGHT \ TEMPLATE_ROWS
                    Dim y1 As Integer = (row + 1) * IMAGE_HEIGHT \ TEMPLATE_ROWS
                    Dim sum As Integer = 0
                    For y As Integer = y0 To y1 - 1
                        For x As Integer = x0 To x1 - 1
                            sum += image(y * IMAGE_WIDTH + x)
                        Next
                    Next
                    template(row * TEMPLATE_COLS + col) = CByte(sum \ ((x1 - x0) * (y1 - y0)))
                Next
            Next
            Return ERROR_NONE
        End Function

        ''' <summary>
        ''' Matched when the correlation of the two templates reaches the level's bar, from 0.60 at
        ''' LOWEST to 0.92 at HIGHEST. A flat (empty) template matches nothing.
        ''' </summary>
        Public Function MatchTemplate(ByVal template1() As Byte, ByVal template2() As Byte, ByVal level As SGFPMSecurityLevel, ByRef matched As Boolean) As Integer
            Dim count As Integer = TEMPLATE_COLS * TEMPLATE_ROWS
            Dim mean1, mean2, covariance, variance1, variance2 As Double
            For i As Integer = 0 To count - 1
                mean1 += template1(i) / count
                mean2 += template2(i) / count
            Next
            For i As Integer = 0 To count - 1
                covariance += (template1(i) - mean1) * (template2(i) - mean2)
                variance1 += (template1(i) - mean1) ^ 2
                variance2 += (template2(i) - mean2) ^ 2
            Next
            matched = variance1 > 0 AndAlso variance2 > 0 AndAlso
                covariance / Math.Sqrt(variance1 * variance2) >= 0.6 + 0.04 * CInt(level)
            Return ERROR_NONE
        End Function
    End Class
End Namespace
