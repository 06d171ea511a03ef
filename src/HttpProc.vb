Imports System.Net
Imports System.IO
Namespace comm
    '取网页内容
    Public Class HttpProc
        ''' <summary>
        ''' Decodes the response body in Proc; set it before calling Proc when the page uses another
        ''' charset.
        ''' </summary>
        Public encoding As System.Text.Encoding = System.Text.Encoding.Default
        Public strRefUrl As String = ""
        Private strUrl As String = ""
        Public Sub New(ByVal strUrl As String)
            Me.strUrl = strUrl
        End Sub
        ''' <summary>
        ''' Fetches strUrl with a GET, sending strRefUrl as the Referer, and returns the whole body;
        ''' GetResponse throws a WebException on an error status or an unreachable server.
        ''' </summary>
        Public Function Proc() As String
            Dim oRequest As HttpWebRequest = WebRequest.Create(strUrl)
            oRequest.Referer = strRefUrl
            Using oResponse As HttpWebResponse = oRequest.GetResponse()
                Using oReader As New StreamReader(oResponse.GetResponseStream(), encoding)
                    Return oReader.ReadToEnd()
                End Using
            End Using
        End Function
    End Class
End Namespace
