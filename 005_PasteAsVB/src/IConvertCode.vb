Public Interface IConvertCode
    ''' <summary>
    ''' Takes C# source text and returns the service's Visual Basic translation.
    ''' </summary>
    Function Convert(ByVal csCode As String) As String
    ReadOnly Property ConverterName() As String
End Interface
