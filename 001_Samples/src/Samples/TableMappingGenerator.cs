/*
 * Builds a CodeDOM tree from the mapping file's text, renders it with the site's CodeProvider into
 * a string and returns that text as bytes.
 */
namespace Samples {
    using System;
    using System.Data;
    using System.IO;
    using System.CodeDom.Compiler;
    using System.CodeDom;
    using System.Text;
    using Microsoft.Win32;
    using System.Runtime.InteropServices;
    using Microsoft.CustomTool;
 
    [Guid("DA336537-7F85-441b-909B-97595D6E9590")]    
    [ComVisibleAttribute(true)]
    public class TableMappingGenerator: BaseCodeGeneratorWithSite{
        public override string GetDefaultExtension(){
            // Prefixes the base extension, so a base of ".cs" gives ".map.cs".
            return ".map" + base.GetDefaultExtension();
        }
        protected override byte[] GenerateCode(string inputFileName, 
            string inputFileContent){
            CodeCompileUnit CCU = CodeDomHelpers.BuildCodeTreeFromMapFile(inputFileContent);
            StringWriter sw = new StringWriter();
            // Passing null options leaves formatting to the provider's defaults.
            CodeProvider.GenerateCodeFromCompileUnit(CCU, sw, null);
            string res = sw.ToString();
            sw.Close();
            // The text is returned as UTF-8 bytes.
            return Encoding.UTF8.GetBytes(res);
        }
    }
}
