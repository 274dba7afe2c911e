Imports System.Text
Imports System.Collections.Specialized
Imports System.Net
Public Class CAConvert
    Implements IConvertCode

    Public Function Convert(ByVal csCode As String) As String Implements IConvertCode.Convert

        ' The form fields carry the source text and fix the direction from C# to VB, and
        ' UploadValues sends them URL-encoded as the POST body.
        Dim col As NameValueCollection = New NameValueCollection
        col.Add("code", csCode)
        col.Add("Language", "C#")
        col.Add("DestinationLanguage", "VB")
        Dim client As New WebClient

        ' This call blocks until the service replies, and network or HTTP failures reach the
        ' caller as a WebException.
        Dim responseData() As Byte = client.UploadValues("http://www.carlosag.net/Tools/CodeTranslator/translate.ashx", "POST", col)
        ' The whole reply is decoded as UTF-8 text and returned as the converted code.
        Dim output As String = System.Text.Encoding.UTF8.GetString(responseData)
        Return output
    End Function

    Public ReadOnly Property ConverterName() As String Implements IConvertCode.ConverterName
        Get
            Return ("Carlos Aguilar's Converter")
        End Get
    End Property
End Class
