Imports Microsoft.VisualStudio.TestTools.UnitTesting
Imports TestPasteAsVB.Paths

'''<summary>
'''This is a test class for PasteAsVB.CAConvert and is intended
'''to contain all PasteAsVB.CAConvert Unit Tests
'''</summary>
<TestClass()> _
Public Class CAConvertTest

    ''' <summary>
    ''' Holds the absolute data folder path. It is set once in MyClassInitialize before any test
    ''' runs, and ConvertTest depends on it.
    ''' </summary>
    Private Shared DataDir As String

    ''' <summary>
    ''' Backing field for TestContext, which the test framework assigns before each test.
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
        ' Runs once before the first test, so every test in the class reads its files from the
        ' same folder.
        DataDir = GetDataDir(testContext)
    End Sub
#End Region

    '''<summary>
    '''A test for PasteAsVB.CAConvert.Convert
    '''</summary>
    <TestMethod()> _
    Public Sub ConvertTest()
        ' Declared as the interface so the converter is called through IConvertCode.Convert.
        Dim target As PasteAsVB.IConvertCode = New PasteAsVB.CAConvert
        ' The C# sample is the same input that WSConvertTest uses. Each converter is checked
        ' against its own expected file.
        Dim code As String = My.Computer.FileSystem.ReadAllText(DataDir + "\CSCode.txt")
        Dim expected As String = My.Computer.FileSystem.ReadAllText(DataDir + "\CAVBCode.txt")
        Dim actual As String
        actual = target.Convert(code)
        ' String equality is exact, so a difference in whitespace or line endings also fails the
        ' test.
        Assert.AreEqual(expected, actual, "PasteAsVB.CAConvert.Convert did not return the expected value.")
        ' Characters outside ASCII in literals and comments come back unchanged.
        Assert.AreEqual("' string s = ""café""; // naïve", target.Convert("string s = ""café""; // naïve"))
    End Sub

End Class
