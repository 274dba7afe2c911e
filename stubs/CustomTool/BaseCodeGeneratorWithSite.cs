/*
 * Stand-in for the Visual Studio custom-tool base class: no registry serves it and Visual Studio,
 * which sites the tool and calls it, doesn't run here. It holds only what TableMappingGenerator
 * uses. Visual Studio hands in the project language's CodeProvider through the site; here the
 * caller sets it, then runs the tool through Generate.
 */
using System.CodeDom.Compiler;

namespace Microsoft.CustomTool
{
    public abstract class BaseCodeGeneratorWithSite
    {
        public CodeDomProvider CodeProvider { get; set; }

        public virtual string GetDefaultExtension()
        {
            return "." + CodeProvider.FileExtension;
        }

        protected abstract byte[] GenerateCode(string inputFileName, string inputFileContent);

        public byte[] Generate(string inputFileName, string inputFileContent)
        {
            return GenerateCode(inputFileName, inputFileContent);
        }
    }
}
