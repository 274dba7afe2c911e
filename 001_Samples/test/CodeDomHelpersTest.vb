' Checks that a mapping document turns into the expected CodeDom tree, and that an MSBuild run of
' the generator task writes C# and VB sources. The first two tests read the examples folder's map
' file and generate.proj, and expect the PostgreSQL customers table to be reachable. Inline
' mappings built by Mapping test how flag values are read and which inputs throw.
Imports System.CodeDom
Imports System.IO
Imports Microsoft.VisualStudio.TestTools.UnitTesting
Imports Samples

'''<summary>
'''Tests of Samples.CodeDomHelpers and Samples.MyTasks.MapGeneratorTask against the example's
'''customers table in PostgreSQL (examples/customers.sql).
'''</summary>
<TestClass()> _
Public Class CodeDomHelpersTest

    ''' <summary>
    ''' Found by going up five folders from the test binary's folder, so it only works while the
    ''' build output stays at that depth below the repository.
    ''' </summary>
    Private Shared ReadOnly ExampleDir As String = Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "../../../../../examples"))

    ''' <summary>
    ''' A mapping of the customers table with the given flag and name attributes.
    ''' </summary>
    Private Shared Function Mapping(ByVal attributes As String) As String
        ' The attributes text goes in unchanged before the closing tag, so callers pass
        ' already-quoted XML attribute text.
        Return "<mappings namespace=""Northwind""><mapping connectionString=""Host=localhost;Username=samples;Password=samples;Database=postgres"" " & _
            "className=""Customer"" tableName=""customers"" selectCommand=""SELECT * FROM customers"" " & attributes & " /></mappings>"
    End Function

    <TestMethod()> _
    Public Sub BuildCodeTreeFromLiveTable()
        ' The namespace and types are read by position, so the test expects the entity, collection
        ' and gateway classes in that order.
        Dim ns As CodeNamespace = CodeDomHelpers.BuildCodeTreeFromMapFile(File.ReadAllText(Path.Combine(ExampleDir, "Customers.map"))).Namespaces(0)
        Assert.AreEqual("Northwind", ns.Name)
        Dim customer As CodeTypeDeclaration = ns.Types(0)
        Assert.AreEqual("Customer", customer.Name)
        Assert.IsTrue(customer.IsPartial)
        ' Property types are compared by their full CLR names, e.g. System.Int32 for the integer
        ' customerid column.
        Dim properties = customer.Members.OfType(Of CodeMemberProperty)().ToDictionary(Function(p) p.Name, Function(p) p.Type.BaseType)
        Assert.AreEqual(GetType(Integer).FullName, properties("customerid"))
        Assert.AreEqual(GetType(String).FullName, properties("companyname"))

        Dim collection As CodeTypeDeclaration = ns.Types(1)
        Assert.AreEqual("CustomerCollection", collection.Name)
        ' CodeDom stores a generic base under its name with the arity suffix, and keeps the
        ' element type separately in TypeArguments.
        Assert.AreEqual("List`1", collection.BaseTypes(0).BaseType)
        Assert.AreEqual("Customer", collection.BaseTypes(0).TypeArguments(0).BaseType)

        Dim gateway As CodeTypeDeclaration = ns.Types(2)
        Assert.AreEqual("Customers", gateway.Name)
        ' Single fails the test unless the gateway has exactly one property.
        Dim connectionString As CodeMemberProperty = gateway.Members.OfType(Of CodeMemberProperty)().Single()
        Assert.AreEqual("ConnectionString", connectionString.Name)
        ' The getter's first statement must be a return of a primitive literal; any other
        ' statement shape makes the conversion or cast fail.
        Dim returned As CodeMethodReturnStatement = connectionString.GetStatements(0)
        Assert.AreEqual("Host=localhost;Username=samples;Password=samples;Database=postgres", CType(returned.Expression, CodePrimitiveExpression).Value)
    End Sub

    <TestMethod()> _
    Public Sub MapGeneratorTaskWritesCSharpByDefaultAndVB()
        Dim outDir As String = Path.Combine(ExampleDir, "generated", "001")
        ' Deleting the folder first means the file checks below can only pass on files this build
        ' wrote.
        If Directory.Exists(outDir) Then Directory.Delete(outDir, True)
        ' With node reuse off, no MSBuild node stays alive after the build.
        Dim msbuild As Process = Process.Start(New ProcessStartInfo("dotnet", "msbuild generate.proj -p:Part=001 -nodeReuse:false") With {.WorkingDirectory = ExampleDir})
        msbuild.WaitForExit()
        Assert.AreEqual(0, msbuild.ExitCode)
        StringAssert.Contains(File.ReadAllText(Path.Combine(outDir, "Customers.cs")), "public class CustomerCollection : List<Customer>")
        StringAssert.Contains(File.ReadAllText(Path.Combine(outDir, "Customers.vb")), "Public Class CustomerCollection")
    End Sub

    <TestMethod()> _
    Public Sub FlagsOtherThanTrueAreFalseAndTheirNamesUnread()
        Dim ns As CodeNamespace = CodeDomHelpers.BuildCodeTreeFromMapFile( _
            Mapping("allowPartialClass=""yes"" allowCollectionClass=""yes"" allowGatewayClass=""yes""")).Namespaces(0)
        ' With every flag set to yes, only one type is emitted, and it is not partial.
        Assert.AreEqual(1, ns.Types.Count)
        Assert.IsFalse(ns.Types(0).IsPartial)
    End Sub

    <TestMethod()> _
    Public Sub MissingMandatoryAttributeThrows()
        ' ThrowsExactly fails on a subclass, so both inputs must raise exactly
        ' NullReferenceException: an empty mappings root, and a mapping that turns on only the
        ' collection class.
        Assert.ThrowsExactly(Of NullReferenceException)(Function() CodeDomHelpers.BuildCodeTreeFromMapFile("<mappings />"))
        Assert.ThrowsExactly(Of NullReferenceException)(Function() CodeDomHelpers.BuildCodeTreeFromMapFile( _
            Mapping("allowPartialClass=""false"" allowCollectionClass=""true"" allowGatewayClass=""false""")))
    End Sub

End Class
