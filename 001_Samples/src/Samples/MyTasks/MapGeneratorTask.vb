Imports Microsoft.Build.Framework
Imports Microsoft.Build.Utilities
Imports System.IO
Imports System.CodeDom.Compiler

Namespace Samples.MyTasks
    ''' <summary>
    ''' MSBuild task that reads the mapping file named by FileName, passes its text to
    ''' CodeDomHelpers.BuildCodeTreeFromMapFile, and writes the resulting compile unit as Language
    ''' source to OutputFileName.
    ''' </summary>
    Public Class MapGeneratorTask
        Inherits Task
        Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Passed to CodeDomProvider.CreateProvider, so it must be a language name that
        ''' CreateProvider recognizes, such as CS or VB. CS applies when the project sets none.
        ''' </summary>
        Private _language As String = "CS"

        Property Language() As String
            Get
                Return _language
            End Get
            Set(ByVal Value As String)
                _language = Value
            End Set
        End Property

        Private _fileName As String
        <Required()> Property FileName() As String
            Get
                Return _fileName
            End Get
            Set(ByVal Value As String)
                _fileName = Value
            End Set
        End Property

        Private _outFileName As String
        ''' <summary>
        ''' Execute also reads this as the target path, so the build must set it.
        ''' </summary>
        <Output()> Property OutputFileName() As String
            Get
                Return _outFileName
            End Get
            Set(ByVal Value As String)
                _outFileName = Value
            End Set
        End Property


        Overrides Function Execute() As Boolean
            Log.LogMessage("Transforming into a " + Language + " file:" + FileName)

            Dim s As String
            Dim cdp As CodeDomProvider
            Dim reader As New StreamReader(FileName)
            s = reader.ReadToEnd()
            reader.Close()

            'creation of the code tree based on the map file:
            Dim cu As System.CodeDom.CodeCompileUnit = CodeDomHelpers.BuildCodeTreeFromMapFile(s)

            ' The StreamWriter replaces any existing file at that path.
            Dim writer As New StreamWriter(OutputFileName)
            Try
                cdp = CodeDomProvider.CreateProvider(_language)
                cdp.GenerateCodeFromCompileUnit(cu, writer, Nothing)
            Finally
                writer.Close()
            End Try
            ' Failures throw out of Execute rather than returning False.
            Return True
        End Function
    End Class

End Namespace
