Public Class WSConvert
    Implements IConvertCode

    Public Function Convert(ByVal csCode As String) As String Implements IConvertCode.Convert
        ' Each call builds a new proxy, whose constructor reads the endpoint from the
        ' application settings.
        Dim webServiceProxy As New PasteAsVB.CSToVBWebService.ConvertCSharp2VBService
        ' This sends a synchronous SOAP request and returns the service's string; SOAP faults
        ' reach the caller as exceptions.
        Return webServiceProxy.Execute(csCode)
    End Function

    Public ReadOnly Property ConverterName() As String Implements IConvertCode.ConverterName
        Get
            Return "Kamal Patel's Converter"
        End Get
    End Property

End Class
