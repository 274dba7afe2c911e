/*
 * Does Visual Studio's part for the custom tool Samples.TableMappingGenerator, and no more: for C#
 * and for VB it hands the tool that language's CodeProvider, runs it on the mapping file given as
 * the argument and writes the bytes it returns beside the input under the tool's default extension
 * (Customers.map gives Customers.map.cs and Customers.map.vb).
 */
using System;
using System.CodeDom.Compiler;
using System.IO;

class CustomToolHost
{
    static void Main(string[] args)
    {
        string input = Path.GetFullPath(args[0]);
        foreach (string language in new[] { "CS", "VB" })
        {
            var tool = new Samples.TableMappingGenerator { CodeProvider = CodeDomProvider.CreateProvider(language) };
            string output = Path.ChangeExtension(input, tool.GetDefaultExtension());
            File.WriteAllBytes(output, tool.Generate(input, File.ReadAllText(input)));
            Console.WriteLine(output);
        }
    }
}
