/*
 * Tests of Samples.CodeDomHelpers, Samples.MyTasks.MapGeneratorTask and the custom tool
 * Samples.TableMappingGenerator against the example's customers table in PostgreSQL
 * (examples/customers.sql).
 */
using System;
using System.CodeDom;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Text;
using Microsoft.CSharp;
using Microsoft.VisualBasic;
using Microsoft.VisualStudio.TestTools.UnitTesting;

namespace Samples.Tests
{
    [TestClass]
    public class CodeDomHelpersTest
    {
        /// <summary>
        /// Resolves five directory levels up from the test assembly's output directory to the
        /// shared examples folder, which holds Customers.map and generate.proj.
        /// </summary>
        static readonly string ExampleDir = Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "../../../../../examples"));
        /// <summary>
        /// Read once, at type initialization; if the file is missing, the type initializer fails
        /// and every test in the class fails with it.
        /// </summary>
        static readonly string CustomersMap = File.ReadAllText(Path.Combine(ExampleDir, "Customers.map"));

        // A mapping of the customers table with the given flag and name attributes.
        static string Mapping(string attributes)
        {
            return "<mappings namespace=\"Northwind\"><mapping connectionString=\"Host=localhost;Username=samples;Password=samples;Database=postgres\" "
                + "className=\"Customer\" tableName=\"customers\" selectCommand=\"SELECT * FROM customers\" " + attributes + " /></mappings>";
        }

        [TestMethod]
        public void BuildCodeTreeFromLiveTable()
        {
            // Needs the PostgreSQL customers table to be reachable, since the property types below
            // come from its columns. The test expects three types in the namespace, in this order:
            // the entity, its collection and the gateway.
            CodeNamespace ns = CodeDomHelpers.BuildCodeTreeFromMapFile(CustomersMap).Namespaces[0];
            Assert.AreEqual("Northwind", ns.Name);
            CodeTypeDeclaration customer = ns.Types[0];
            Assert.AreEqual("Customer", customer.Name);
            Assert.IsTrue(customer.IsPartial);
            // Keys are the lowercase column names; ToDictionary would throw if two properties
            // shared a name. BaseType holds the full type name, for example "System.Int32" for
            // customerid.
            var properties = customer.Members.OfType<CodeMemberProperty>().ToDictionary(p => p.Name, p => p.Type.BaseType);
            Assert.AreEqual(typeof(int).FullName, properties["customerid"]);
            Assert.AreEqual(typeof(string).FullName, properties["companyname"]);

            CodeTypeDeclaration collection = ns.Types[1];
            Assert.AreEqual("CustomerCollection", collection.Name);
            // A generic base type's BaseType carries the arity suffix, as in List`1, while the
            // type argument Customer sits in TypeArguments.
            Assert.AreEqual("List`1", collection.BaseTypes[0].BaseType);
            Assert.AreEqual("Customer", collection.BaseTypes[0].TypeArguments[0].BaseType);

            CodeTypeDeclaration gateway = ns.Types[2];
            Assert.AreEqual("Customers", gateway.Name);
            // Single also asserts that the gateway declares exactly one property.
            CodeMemberProperty connectionString = gateway.Members.OfType<CodeMemberProperty>().Single();
            Assert.AreEqual("ConnectionString", connectionString.Name);
            // The getter's first statement must return the connection string as a literal, not
            // read it from configuration.
            var returned = (CodeMethodReturnStatement)connectionString.GetStatements[0];
            Assert.AreEqual("Host=localhost;Username=samples;Password=samples;Database=postgres", ((CodePrimitiveExpression)returned.Expression).Value);
        }

        [TestMethod]
        public void MapGeneratorTaskWritesCSharpByDefaultAndVB()
        {
            string outDir = Path.Combine(ExampleDir, "generated", "003");
            // Deleting earlier output first keeps stale files from satisfying the assertions
            // below.
            if (Directory.Exists(outDir)) Directory.Delete(outDir, true);
            // -nodeReuse:false makes MSBuild's worker nodes exit with the build instead of staying
            // alive.
            Process msbuild = Process.Start(new ProcessStartInfo("dotnet", "msbuild generate.proj -p:Part=003 -nodeReuse:false") { WorkingDirectory = ExampleDir });
            msbuild.WaitForExit();
            Assert.AreEqual(0, msbuild.ExitCode);
            // One run must produce both files, C# and VB, from the same mapping.
            StringAssert.Contains(File.ReadAllText(Path.Combine(outDir, "Customers.cs")), "public class CustomerCollection : List<Customer>");
            StringAssert.Contains(File.ReadAllText(Path.Combine(outDir, "Customers.vb")), "Public Class CustomerCollection");
        }

        [TestMethod]
        public void FlagsOtherThanTrueAreFalseAndTheirNamesUnread()
        {
            // With every flag set to "yes", the test expects only the entity class and no partial
            // modifier, so any value other than "true" counts as false.
            CodeNamespace ns = CodeDomHelpers.BuildCodeTreeFromMapFile(
                Mapping("allowPartialClass=\"yes\" allowCollectionClass=\"yes\" allowGatewayClass=\"yes\"")).Namespaces[0];
            Assert.AreEqual(1, ns.Types.Count);
            Assert.IsFalse(ns.Types[0].IsPartial);
        }

        [TestMethod]
        public void MissingMandatoryAttributeThrows()
        {
            // ThrowsExactly fails if a derived exception type is thrown. An empty mappings element
            // and a gateway without its collection class must both fail this way.
            Assert.ThrowsExactly<NullReferenceException>(() => CodeDomHelpers.BuildCodeTreeFromMapFile("<mappings />"));
            Assert.ThrowsExactly<NullReferenceException>(() => CodeDomHelpers.BuildCodeTreeFromMapFile(
                Mapping("allowPartialClass=\"false\" allowCollectionClass=\"false\" allowGatewayClass=\"true\"")));
        }

        [TestMethod]
        public void TableMappingGeneratorDefaultExtension()
        {
            // The expected ".map.cs" and ".map.vb" keep ".map" ahead of the provider's extension,
            // so Path.ChangeExtension on Customers.map yields Customers.map.cs.
            Assert.AreEqual(".map.cs", new TableMappingGenerator { CodeProvider = new CSharpCodeProvider() }.GetDefaultExtension());
            Assert.AreEqual(".map.vb", new TableMappingGenerator { CodeProvider = new VBCodeProvider() }.GetDefaultExtension());
        }

        [TestMethod]
        public void TableMappingGeneratorGeneratesFromLiveTable()
        {
            var tool = new TableMappingGenerator { CodeProvider = new VBCodeProvider() };
            // Generate returns encoded bytes, decoded here as UTF-8 before searching the source.
            string source = Encoding.UTF8.GetString(tool.Generate("Customers.map", CustomersMap));
            // Under the VB provider the int column becomes an Overridable property of type
            // Integer.
            StringAssert.Contains(source, "Public Overridable Property customerid() As Integer");
            StringAssert.Contains(source, "Inherits List(Of Customer)");
            StringAssert.Contains(source, "Return \"Host=localhost;Username=samples;Password=samples;Database=postgres\"");
        }
    }
}
