Imports Microsoft.VisualStudio.TestTools.UnitTesting
Imports TestPasteAsVB.Paths

'''<summary>
'''This is a test class for PasteAsVB.WSConvert and is intended
'''to contain all PasteAsVB.WSConvert Unit Tests
'''</summary>
<TestClass()> _
Public Class WSConvertTest

    ''' <summary>
    ''' Shared because the Shared MyClassInitialize fills it. ConvertTest builds both file paths
    ''' from it.
    ''' </summary>
    Private Shared DataDir As String

    ''' <summary>
    ''' Stores the context the framework gives each test through the TestContext property.
    ''' </summary>
    Private testContextInstance As TestContext

    '''<summary>
    '''Gets or sets the test context which provides
    '''information about and functionality for the current test run.
    '''</summary>
    Public Property TestContext() As TestContext
        Get
            Return testContextInstance
        End Get
        Set(ByVal value As TestContext)
            testContextInstance = value
        End Set
    End Property

#Region "Additional test attributes"
    'You can use the following additional attributes as you write your tests:
    'Use ClassInitialize to run code before running the first test in the class
    <ClassInitialize()> _
    Public Shared Sub MyClassInitialize(ByVal testContext As TestContext)
        ' Resolves the folder once per class run rather than in every test.
        DataDir = GetDataDir(testContext)
    End Sub
#End Region

    '''<summary>
    '''A test for PasteAsVB.WSConvert.Convert
    '''</summary>
    <TestMethod()> _
    Public Sub ConvertTest()
        ' Created behind IConvertCode, so only the interface's Convert method is exercised.
        Dim target As PasteAsVB.IConvertCode = New PasteAsVB.WSConvert
        Dim code As String = My.Computer.FileSystem.ReadAllText(DataDir + "\CSCode.txt")
        ' The expected output for this converter is kept apart from CAVBCode.txt because the two
        ' converters produce different Visual Basic text from the same input.
        Dim expected As String = My.Computer.FileSystem.ReadAllText(DataDir + "\WSVBCode.txt")
        Dim actual As String
        actual = target.Convert(code)
        ' Compares the full text exactly. Any character difference, including a trailing newline,
        ' fails the test with this message.
        Assert.AreEqual(expected, actual, "PasteAsVB.WSConvert.Convert did not return the expected value.")
    End Sub

    '''<summary>
    '''A test for the proxy's ExecuteAsync, whose answer comes through ExecuteCompleted
    '''</summary>
    <TestMethod()> _
    Public Sub ExecuteAsyncTest()
        Dim proxy As New PasteAsVB.CSToVBWebService.ConvertCSharp2VBService
        Dim completed As PasteAsVB.CSToVBWebService.ExecuteCompletedEventArgs = Nothing
        Dim done As New System.Threading.ManualResetEvent(False)
        AddHandler proxy.ExecuteCompleted, Sub(sender As Object, e As PasteAsVB.CSToVBWebService.ExecuteCompletedEventArgs)
                                               completed = e
                                               done.Set()
                                           End Sub
        proxy.ExecuteAsync(My.Computer.FileSystem.ReadAllText(DataDir + "\CSCode.txt"))
        Assert.IsTrue(done.WaitOne(30000), "ExecuteCompleted was not raised.")
        Assert.AreEqual(My.Computer.FileSystem.ReadAllText(DataDir + "\WSVBCode.txt"), completed.Result)
    End Sub

End Class
