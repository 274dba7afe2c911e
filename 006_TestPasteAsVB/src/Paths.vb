Imports Microsoft.VisualStudio.TestTools.UnitTesting
Imports System.IO

Module Paths

    Function GetDataDir(ByVal context As TestContext) As String
        ' Goes two levels above the test run directory and then into TestPasteAsVB\data.
        ' GetFullPath collapses the ".." segments.
        Return Path.GetFullPath(context.TestDir + "\..\..\TestPasteAsVB\data")
    End Function

End Module
