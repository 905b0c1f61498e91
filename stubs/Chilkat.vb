' Stand-in for the Chilkat HTTP library, which is not to be had here: the members the program
' calls, doing the work with the framework's own HTTP client. UnlockComponent is that library's
' licence check: no key is made and nothing is granted.
Imports System.IO
Imports System.Net
Imports System.Text

Namespace Chilkat
    Public Class Http
        Private Const TIMEOUT_MS As Integer = 10000

        ''' <summary>Always False: the stand-in holds no licence.</summary>
        Public Function UnlockComponent(ByVal unlockCode As String) As Boolean
            Return False
        End Function

        ''' <summary>GET of the URL; the body as text, or Nothing when the request fails.</summary>
        Public Function QuickGetStr(ByVal url As String) As String
            Try
                Dim request As HttpWebRequest = CType(WebRequest.Create(url), HttpWebRequest)
                request.Timeout = TIMEOUT_MS
                request.Proxy = Nothing
                Using response As WebResponse = request.GetResponse()
                    Using reader As New StreamReader(response.GetResponseStream())
                        Return reader.ReadToEnd()
                    End Using
                End Using
            Catch ex As WebException
                Return Nothing
            End Try
        End Function
    End Class

    Public Class CkString
        Private m_Text As String = ""

        Public Sub setString(ByVal text As String)
            m_Text = If(text, "")
        End Sub

        ''' <summary>Writes the text to the file in the named charset.</summary>
        Public Function saveToFile(ByVal path As String, ByVal charset As String) As Boolean
            Dim text_encoding As Encoding = Encoding.GetEncoding(charset)
            If TypeOf text_encoding Is UTF8Encoding Then text_encoding = New UTF8Encoding(False)
            File.WriteAllText(path, m_Text, text_encoding)
            Return True
        End Function
    End Class
End Namespace
