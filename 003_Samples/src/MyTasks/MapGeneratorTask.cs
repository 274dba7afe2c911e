/*
 * An MSBuild task that reads the whole mapping file named by FileName, hands its text to
 * CodeDomHelpers.BuildCodeTreeFromMapFile, and writes the returned CodeDOM tree to OutputFileName
 * using the code provider chosen by Language.
 */
using System.CodeDom;
using System.CodeDom.Compiler;
using Microsoft.Build.Utilities;
using Microsoft.Build.Framework;
using System.Data.Common;
using System.Data.SqlClient;
using System.IO;

namespace Samples.MyTasks
{
    public class MapGeneratorTask: Task
    {
        private string _language = "CS";//default language of output file.
        public string Language
        {
            set { _language = value; }
            get { return _language; }
        }

        private string _fileName;
        [Required()]
        public string FileName
        {
            set {_fileName = value; }
            get { return _fileName; }
        }

        private string _outFileName;
        /// <summary>
        /// Execute reads this value but never assigns it, so the caller must supply the output path
        /// before the task runs.
        /// </summary>
        [Output()]
        public string OutputFileName
        {
            set { _outFileName = value; }
            get { return _outFileName; }
        }

        public override bool Execute()
        {
            this.Log.LogMessage("Transforming into a "+Language+" file:" + FileName);
            StreamReader sr = new StreamReader(FileName);
            string mappingInfo = sr.ReadToEnd();
            sr.Close();

            CodeCompileUnit compileUnit = CodeDomHelpers.BuildCodeTreeFromMapFile(mappingInfo);
            StreamWriter sw = new StreamWriter(this.OutputFileName);
            try
            {
                // Language is passed as a CodeDOM language name, "CS" unless set; a name with no
                // registered provider makes CreateProvider throw after the output file has already
                // been opened, and the writer is closed either way.
                CodeDomProvider provider = CodeDomProvider.CreateProvider(_language);
                provider.GenerateCodeFromCompileUnit(compileUnit, sw, null);
            }
            finally
            {
                sw.Close();
            }
            return true;
        }
    }
}
