/*
 * Turns mapping XML into a CodeDOM compile unit in two stages. ExtractInfo parses the root's
 * namespace attribute and each mappings/mapping element into a MapFileTableDescriptor.
 * GenerateCodeDomTree then builds one namespace that holds, for each mapping, a data class whose
 * fields and properties come from the SQL Server schema of that mapping's select command. It also
 * adds an optional List-derived collection class and an optional partial gateway class exposing
 * the connection string. The descriptors are the only state passed between the stages, and every
 * mapping contacts its database during generation.
 */
using System;
using System.Collections.Generic;
using System.CodeDom;
using System.CodeDom.Compiler;
using Microsoft.CSharp;
using Microsoft.VisualBasic;
using Microsoft.Build.Framework;
using Microsoft.Build.Utilities;

using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using System.Xml;
using System.Data.OleDb;


namespace Samples
{
    public class CodeDomHelpers
    {
        #region exported APIs
        /// <summary>
        /// Every mapping is parsed before any database is contacted, so a malformed map file fails
        /// without reaching a server.
        /// </summary>
        public static CodeCompileUnit BuildCodeTreeFromMapFile(string mappingInfo)
        {
            MapFileDescriptor mapDesc = ExtractInfo(mappingInfo);
            
            return GenerateCodeDomTree(mapDesc);
        }

        private static MapFileDescriptor ExtractInfo(string mappingInfo)
        {
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(mappingInfo);
            
            // navigate the root
            XmlNode root = doc.DocumentElement;
            // A root without a namespace attribute makes the indexer return null, and the .Value
            // access throws a NullReferenceException.
            string ns = root.Attributes["namespace"].Value;

            // navigate <mapping> nodes
            XmlNodeList mappings = doc.SelectNodes("mappings/mapping");
            // The array is sized from the node list, so a file with no mapping elements yields an
            // empty array and later a namespace holding only the import.
            MapFileTableDescriptor[] ds = new MapFileTableDescriptor[mappings.Count];
            for (int i = 0; i < ds.Length; i++)
            {
                XmlNode mapping = mappings[i];
                MapFileTableDescriptor desc = new MapFileTableDescriptor();
                ds[i] = desc;
                // Each attribute read unconditionally here is required: a missing one gives a null
                // attribute node and the .Value access throws.
                desc.ConnectionString = mapping.Attributes["connectionString"].Value;
                desc.ClassName = mapping.Attributes["className"].Value;
                desc.TableName = mapping.Attributes["tableName"].Value;
                desc.SelectCommand = mapping.Attributes["selectCommand"].Value;
                bool isPartial = false;
                // TryParse accepts only true or false, ignoring case, and leaves false otherwise,
                // so values such as "yes" or "1" turn partial classes off without any error.
                bool.TryParse(mapping.Attributes["allowPartialClass"].Value, out isPartial);
                desc.IsPartial = isPartial;
                bool allowCollectionClass = false;                
                bool.TryParse(mapping.Attributes["allowCollectionClass"].Value, out allowCollectionClass);
                desc.AllowCollectionClass = allowCollectionClass;
                // The collection class name is read, and therefore required, only when the
                // collection flag parsed as true.
                if (allowCollectionClass)
                    desc.CollectionClassName = mapping.Attributes["collectionClassName"].Value;
                bool allowGatewayClass = false;
                desc.AllowGatewayClass = false;
                // A value that fails to parse leaves both the local and the descriptor flag false,
                // so gatewayClassName is then never read.
                if (bool.TryParse(mapping.Attributes["allowGatewayClass"].Value, out allowGatewayClass))
                    desc.AllowGatewayClass = allowGatewayClass;
                if (allowGatewayClass)
                    desc.GatewayClassName = mapping.Attributes["gatewayClassName"].Value;
            }

            MapFileDescriptor mapFileDesc = new MapFileDescriptor();
            mapFileDesc.Namespace = ns;
            mapFileDesc.Descriptors = ds;
            return mapFileDesc;
        }
        #endregion
        
        #region code generation
        private static CodeCompileUnit GenerateCodeDomTree(MapFileDescriptor desc)
        {
#region code dom tree generation
            // prepare
            CodeCompileUnit myCompileUnit = new CodeCompileUnit();

            // put everything inside our namespace
            CodeNamespaceImport nsImport = new CodeNamespaceImport("System.Collections.Generic");
            // All generated types share this one namespace, and the System.Collections.Generic
            // import lets the collection classes name List without qualification.
            CodeNamespace myNamespace = new CodeNamespace(desc.Namespace);
            myNamespace.Imports.Add(nsImport);
            myCompileUnit.Namespaces.Add(myNamespace);

            // for each MapFileTableDescriptor, create a class in the namespace
            for (int i = 0; i < desc.Descriptors.Length; i++)
            {
                MapFileTableDescriptor mapDesc = desc.Descriptors[i];

                // declare DTO class
                CodeTypeDeclaration myTypeDeclaration = new CodeTypeDeclaration(mapDesc.ClassName);
                myTypeDeclaration.IsPartial = mapDesc.IsPartial;
                myNamespace.Types.Add(myTypeDeclaration);

                // FillSchema with SchemaType.Mapped opens the connection, runs the select command
                // for its schema only without loading rows, and closes the connection again.
                SqlDataAdapter da = new SqlDataAdapter(mapDesc.SelectCommand, mapDesc.ConnectionString);
                DataTable dt = new DataTable();
                da.FillSchema(dt, SchemaType.Mapped);

                for (int j = 0; j < dt.Columns.Count; j++)
                {
                    DataColumn col = dt.Columns[j];
                    // determine data type and name
                    string colName = col.ColumnName;
                    Type colType = col.DataType;

                    // define a field to hold the property value
                    string colFieldName = "_" + colName.ToLower();

                    // The field takes the column's .NET DataType, such as Int32 or String, as
                    // reported by the schema.
                    CodeMemberField myField = new CodeMemberField(colType, colFieldName);
                    myTypeDeclaration.Members.Add(myField);

                    // define a property

                    CodeMemberProperty property = new CodeMemberProperty();
                    property.Name = col.ColumnName;
                    property.Type = new CodeTypeReference(col.DataType);
                    property.Attributes = MemberAttributes.Public;
					
                    //define a field reference expression
                    CodeFieldReferenceExpression fieldReferenceExpression = new CodeFieldReferenceExpression();
                    fieldReferenceExpression.TargetObject = new CodeThisReferenceExpression();
                    fieldReferenceExpression.FieldName = colFieldName;
                    
                    //define a return statement
                    CodeMethodReturnStatement returnStatement = new CodeMethodReturnStatement(fieldReferenceExpression);
                    
                    //add the return statement to the GetStatements collection of the custom property
                    property.GetStatements.Add(returnStatement);
                    
                    //define an assign statement
                    CodeAssignStatement statement = new CodeAssignStatement();
                    statement.Left = fieldReferenceExpression;
                    // CodePropertySetValueReferenceExpression renders as the setter's implicit
                    // value keyword in the target language.
                    CodePropertySetValueReferenceExpression valueReferenceExpression = new CodePropertySetValueReferenceExpression();                    
                    statement.Right = valueReferenceExpression;
                    property.SetStatements.Add(statement);
                    
                    myTypeDeclaration.Members.Add(property);

                }

                // Types are added in mapping order, so the namespace lists each data class
                // followed by its optional collection and gateway types.
                if (mapDesc.AllowCollectionClass)
                {
                    // declare collection class
                    // generates: public class [DTOClassName]Collection : List<$DTOClassName>{}
                    string collectionClassName = mapDesc.CollectionClassName;
                    CodeTypeDeclaration collectionClass = new CodeTypeDeclaration(collectionClassName);
                    
                    // The base is the generic reference List<ClassName>, resolved through the
                    // namespace import; for example, ClassName Order with CollectionClassName
                    // Orders gives class Orders : List<Order>.
                    CodeTypeReference baseType = new CodeTypeReference("List", CodeTypeReferenceOptions.GenericTypeParameter);
                    baseType.TypeArguments.Add(mapDesc.ClassName);
                    collectionClass.BaseTypes.Add(baseType);
                    myNamespace.Types.Add(collectionClass);
                }

                if (mapDesc.AllowGatewayClass)
                {
                    //declare gateway class. 
                    string gatewayClassName = mapDesc.GatewayClassName;
                    CodeTypeDeclaration gatewayClass = new CodeTypeDeclaration(gatewayClassName);
                    // The gateway is always partial, so other source files can add members beside
                    // the generated ConnectionString property.
                    gatewayClass.IsPartial = true;
                    myNamespace.Types.Add(gatewayClass);

                    //define a connection string property, which is read-only.
                    //Generated code: public static string ConnectionString { get{return "..."} }
                    CodeMemberProperty property = new CodeMemberProperty();
                    property.Name = "ConnectionString";
                    property.Type = new CodeTypeReference(typeof(string));
                    property.Attributes = MemberAttributes.Static | MemberAttributes.Public;
                    
                    //define a primitive expression holding the connection string
                    CodePrimitiveExpression connectionStringExpression = new CodePrimitiveExpression(mapDesc.ConnectionString);
                    
                    //define a return statement
                    CodeMethodReturnStatement returnStatement = new CodeMethodReturnStatement(connectionStringExpression);
                    
                    //add the return statement to the GetStatements collection of the custom property
                    property.GetStatements.Add(returnStatement);

                    gatewayClass.Members.Add(property);
                }

            }
            // Nothing is written here; the caller chooses the output language and writes the unit
            // out.
            return myCompileUnit;
#endregion
        }
        #endregion
    }

    #region descriptors
    /// <summary>
    /// Holds the parsed map file: the target namespace and one descriptor per mapping element, in
    /// document order.
    /// </summary>
    internal class MapFileDescriptor
    {
        public string Namespace;
        public MapFileTableDescriptor[] Descriptors;
    }
    /// <summary>
    /// Settings from one mapping element; generation reads the select command rather than
    /// TableName, and the collection and gateway names stay null when their flags are false.
    /// </summary>
    internal class MapFileTableDescriptor
    {
        public string ConnectionString;
        public string TableName;
        public string ClassName;
        public string SelectCommand;
        public bool IsPartial;
        public bool AllowCollectionClass;
        public string CollectionClassName;
        public bool AllowGatewayClass;
        public string GatewayClassName;
    }
    #endregion

}
