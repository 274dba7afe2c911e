Imports System.CodeDom
Imports System.CodeDom.Compiler
Imports System.Data
Imports System.Data.SqlClient
Imports System.Xml
Imports System.Collections.Generic

Namespace Samples
''' <summary>
''' Turns an XML mapping document into a CodeDOM compile unit in two passes. ExtractInfo parses the
''' XML into a MapFileDescriptor that holds one MapFileTableDescriptor per mapping element.
''' GenerateCodeDomTree then walks those descriptors, reads each table's schema through its select
''' command, and adds a data class per table, plus optional list and gateway classes, to a single
''' namespace. The two descriptor classes are plain field holders passed between the passes.
''' Generation needs a live database connection, because column names and types come from the
''' database and not from the XML.
''' </summary>
Public Class CodeDomHelpers
    Public Shared Function BuildCodeTreeFromMapFile(ByVal mappingInfo As String) As System.CodeDom.CodeCompileUnit
        Dim info As MapFileDescriptor = ExtractInfo(mappingInfo)
        Return GenerateCodeDomTree(info)
    End Function

    Private Shared Function ExtractInfo(ByVal mappingInfo As String) As MapFileDescriptor
        Dim xmlDoc As New XmlDocument()
        xmlDoc.LoadXml(mappingInfo)

        Dim mapElement As XmlNode = xmlDoc.DocumentElement

        ' The root element must carry a namespace attribute. Attributes(name) returns Nothing for
        ' an absent attribute, so reading Value then throws.
        Dim namespaceStr As String = mapElement.Attributes("namespace").Value
        ' The path is relative to the document, so only mapping elements directly under a root
        ' named mappings are found. With none, the array below is empty and the loop is skipped.
        Dim tables As XmlNodeList = xmlDoc.SelectNodes("mappings/mapping")
        'Process the table list:
        Dim descriptors(tables.Count - 1) As MapFileTableDescriptor

        Dim i As Integer
        For i = 0 To descriptors.Length - 1
            Dim table As XmlNode = tables(i)
            Dim desc As New MapFileTableDescriptor
            Dim allowCollectionClass As Boolean
            Dim allowGatewayClass As Boolean

            descriptors(i) = desc
            ' connectionString, className, tableName and selectCommand are mandatory in the same
            ' way as namespace.
            desc.ConnectionString = table.Attributes("connectionString").Value
            desc.ClassName = table.Attributes("className").Value
            desc.TableName = table.Attributes("tableName").Value
            desc.SelectCommand = table.Attributes("selectCommand").Value

            Dim allowPartialClass As Boolean = False
            ' TryParse gives False for any text it cannot read as a Boolean, such as "yes". The
            ' attribute itself must still exist.
            Boolean.TryParse(table.Attributes("allowPartialClass").Value, _
                        allowPartialClass)
            desc.IsPartial = allowPartialClass

            allowCollectionClass = False
            Boolean.TryParse(table.Attributes("allowCollectionClass").Value, _
            allowCollectionClass)
            desc.AllowCollectionClass = allowCollectionClass
            ' collectionClassName is read only when the flag is true, so it may be omitted
            ' otherwise.
            If (allowCollectionClass) Then
                desc.CollectionClassName = table.Attributes("collectionClassName").Value
            End If
            allowGatewayClass = False
            desc.AllowGatewayClass = False
            If Boolean.TryParse(table.Attributes("allowGatewayClass").Value, allowGatewayClass) Then
                desc.AllowGatewayClass = allowGatewayClass
            End If

            ' gatewayClassName is likewise needed only when the gateway flag parsed as true.
            If (allowGatewayClass) Then
                desc.GatewayClassName = table.Attributes("gatewayClassName").Value
            End If
        Next

        Dim ret As New MapFileDescriptor
        ret.Namespace = namespaceStr
        ret.Descriptors = descriptors
        Return ret
    End Function

    Private Shared Function GenerateCodeDomTree(ByVal desc As MapFileDescriptor) As CodeCompileUnit
        Dim ccu As New CodeCompileUnit
        Dim nsImport As New CodeNamespaceImport("System.Collections.Generic")
        ' Every generated type goes into this one namespace. Its System.Collections.Generic import
        ' lets the list base type below be written by its short name.
        Dim ns As New CodeNamespace(desc.Namespace)
        ns.Imports.Add(nsImport)
        ccu.Namespaces.Add(ns)
        Dim i As Integer
        For i = 0 To desc.Descriptors.Length - 1
            Dim tableDesc As MapFileTableDescriptor = desc.Descriptors(i)
            Dim ctd As New CodeTypeDeclaration(tableDesc.ClassName)
            ctd.IsPartial = tableDesc.IsPartial

            'store the class in the namespace
            ns.Types.Add(ctd)

            'Get the schema of the table:
            Dim da As New SqlDataAdapter(tableDesc.SelectCommand, _
                                tableDesc.ConnectionString)

            Dim dt As New DataTable
            ' FillSchema runs the select command only for its schema and adds columns with their
            ' names and .NET types to dt without loading rows. The adapter opens and closes the
            ' connection itself, and any connection or SQL failure surfaces here as an exception.
            da.FillSchema(dt, SchemaType.Mapped)

            Dim j As Integer
            For j = 0 To dt.Columns.Count - 1
                Dim col As DataColumn = dt.Columns(j)
                Dim name As String = col.ColumnName
                Dim colType As Type = col.DataType

                ' Each column becomes a private backing field plus a public property. For a String
                ' column FirstName, the field is _firstname and the property is FirstName. Two
                ' columns whose names differ only in case map to the same field name.
                Dim fieldName As String = "_" + name.ToLower()
                'Add property
                Dim ctmField As New CodeMemberField(colType, fieldName)
                ctd.Members.Add(ctmField)

                Dim ctmProperty = New CodeMemberProperty
                ctmProperty.Name = col.ColumnName
                ctmProperty.Type = New CodeTypeReference(col.DataType)
                ctmProperty.Attributes = MemberAttributes.Public

                ' The getter's return and the setter's assignment share this one field reference
                ' object.
                Dim fieldRefEx = New CodeFieldReferenceExpression
                fieldRefEx.TargetObject = New CodeThisReferenceExpression
                fieldRefEx.FieldName = fieldName

                Dim get_return = New CodeMethodReturnStatement(fieldRefEx)
                ctmProperty.GetStatements.Add(get_return)

                Dim ca = New CodeAssignStatement
                ca.Left = fieldRefEx
                ca.Right = New CodePropertySetValueReferenceExpression
                ctmProperty.SetStatements.Add(ca)

                ctd.Members.Add(ctmProperty)
            Next
            'The table class now contains the field declaration as well
            'as the property accesors. Do we want to also generate a collection class?
            If (tableDesc.AllowCollectionClass) Then
                'declare the collection class containing information objects:
                Dim collectionName As String = tableDesc.CollectionClassName

                Dim ctdCollection As New CodeTypeDeclaration(collectionName)
                'Derive the collection from a generic list of class items:
                Dim baseType As New CodeTypeReference("List", CodeTypeReferenceOptions.GenericTypeParameter)
                baseType.TypeArguments.Add(tableDesc.ClassName)
                ctdCollection.BaseTypes.Add(baseType)
                ns.Types.Add(ctdCollection)
            End If
            'Do we want to also generate a gateway class?
            If (tableDesc.AllowGatewayClass) Then
                'declare the gateway class:
                Dim gatewayName As String = tableDesc.GatewayClassName
                Dim ctdGateway As New CodeTypeDeclaration(gatewayName)
                ' The gateway is always partial, whatever allowPartialClass says.
                ctdGateway.IsPartial = True
                ns.Types.Add(ctdGateway)

                Dim ctmProperty = New CodeMemberProperty
                ctmProperty.Name = "ConnectionString"
                ctmProperty.Type = New CodeTypeReference(GetType(String))
                ' Static with only a getter, so the generated property is read-only and reached
                ' through the class name.
                ctmProperty.Attributes = MemberAttributes.Public Or MemberAttributes.Static

                ' The mapping's connection string is embedded as a literal in the generated
                ' source.
                Dim connectionStringEx = New CodePrimitiveExpression(tableDesc.ConnectionString)

                Dim get_return = New CodeMethodReturnStatement(connectionStringEx)
                ctmProperty.GetStatements.Add(get_return)

                ctdGateway.Members.Add(ctmProperty)
            End If
        Next

        Return ccu
    End Function
End Class

Class MapFileDescriptor
    Public [Namespace] As String
    Public Descriptors() As MapFileTableDescriptor
End Class

Class MapFileTableDescriptor
    Public ConnectionString As String
    Public TableName As String
    Public ClassName As String
    Public SelectCommand As String
    Public IsPartial As Boolean
    Public AllowCollectionClass As Boolean
    Public CollectionClassName As String
    Public AllowGatewayClass As Boolean
    Public GatewayClassName As String
End Class

End Namespace
