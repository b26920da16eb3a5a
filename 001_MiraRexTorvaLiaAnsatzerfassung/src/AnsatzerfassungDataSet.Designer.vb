
<System.Serializable(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.ComponentModel.ToolboxItem(true),  _
 System.Xml.Serialization.XmlSchemaProviderAttribute("GetTypedDataSetSchema"),  _
 System.Xml.Serialization.XmlRootAttribute("AnsatzerfassungDataSet"),  _
 System.ComponentModel.Design.HelpKeywordAttribute("vs.data.DataSet"),  _
 System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2240:ImplementISerializableCorrectly")>  _
Public Class AnsatzerfassungDataSet
    Inherits Global.System.Data.DataSet
    
    Private tableAnsatzerfassungSelect As AnsatzerfassungSelectDataTable
    
    Private _schemaSerializationMode As Global.System.Data.SchemaSerializationMode = Global.System.Data.SchemaSerializationMode.IncludeSchema
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Public Sub New()
        MyBase.New
        Me.BeginInit
        Me.InitClass
        Dim schemaChangedHandler As Global.System.ComponentModel.CollectionChangeEventHandler = AddressOf Me.SchemaChanged
        AddHandler MyBase.Tables.CollectionChanged, schemaChangedHandler
        AddHandler MyBase.Relations.CollectionChanged, schemaChangedHandler
        Me.EndInit
        Me.InitExpressions
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context, false)
        If (Me.IsBinarySerialized(info, context) = true) Then
            Me.InitVars(false)
            Dim schemaChangedHandler1 As Global.System.ComponentModel.CollectionChangeEventHandler = AddressOf Me.SchemaChanged
            AddHandler Me.Tables.CollectionChanged, schemaChangedHandler1
            AddHandler Me.Relations.CollectionChanged, schemaChangedHandler1
            If (Me.DetermineSchemaSerializationMode(info, context) = Global.System.Data.SchemaSerializationMode.ExcludeSchema) Then
                Me.InitExpressions
            End If
            Return
        End If
        Dim strSchema As String = CType(info.GetValue("XmlSchema", GetType(String)),String)
        If (Me.DetermineSchemaSerializationMode(info, context) = Global.System.Data.SchemaSerializationMode.IncludeSchema) Then
            Dim ds As Global.System.Data.DataSet = New Global.System.Data.DataSet()
            ds.ReadXmlSchema(New Global.System.Xml.XmlTextReader(New Global.System.IO.StringReader(strSchema)))
            If (Not (ds.Tables("AnsatzerfassungSelect")) Is Nothing) Then
                MyBase.Tables.Add(New AnsatzerfassungSelectDataTable(ds.Tables("AnsatzerfassungSelect")))
            End If
            Me.DataSetName = ds.DataSetName
            Me.Prefix = ds.Prefix
            Me.Namespace = ds.Namespace
            Me.Locale = ds.Locale
            Me.CaseSensitive = ds.CaseSensitive
            Me.EnforceConstraints = ds.EnforceConstraints
            Me.Merge(ds, false, Global.System.Data.MissingSchemaAction.Add)
            Me.InitVars
        Else
            Me.ReadXmlSchema(New Global.System.Xml.XmlTextReader(New Global.System.IO.StringReader(strSchema)))
            Me.InitExpressions
        End If
        Me.GetSerializationData(info, context)
        Dim schemaChangedHandler As Global.System.ComponentModel.CollectionChangeEventHandler = AddressOf Me.SchemaChanged
        AddHandler MyBase.Tables.CollectionChanged, schemaChangedHandler
        AddHandler Me.Relations.CollectionChanged, schemaChangedHandler
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property AnsatzerfassungSelect() As AnsatzerfassungSelectDataTable
        Get
            Return Me.tableAnsatzerfassungSelect
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"),  _
     Global.System.ComponentModel.BrowsableAttribute(true),  _
     Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Visible)>  _
    Public Overrides Property SchemaSerializationMode() As Global.System.Data.SchemaSerializationMode
        Get
            Return Me._schemaSerializationMode
        End Get
        Set
            Me._schemaSerializationMode = value
        End Set
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"),  _
     Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public Shadows ReadOnly Property Tables() As Global.System.Data.DataTableCollection
        Get
            Return MyBase.Tables
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"),  _
     Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public Shadows ReadOnly Property Relations() As Global.System.Data.DataRelationCollection
        Get
            Return MyBase.Relations
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Protected Overrides Sub InitializeDerivedDataSet()
        Me.BeginInit
        Me.InitClass
        Me.EndInit
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Public Overrides Function Clone() As Global.System.Data.DataSet
        Dim cln As AnsatzerfassungDataSet = CType(MyBase.Clone,AnsatzerfassungDataSet)
        cln.InitVars
        cln.InitExpressions
        cln.SchemaSerializationMode = Me.SchemaSerializationMode
        Return cln
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Protected Overrides Function ShouldSerializeTables() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Protected Overrides Function ShouldSerializeRelations() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Protected Overrides Sub ReadXmlSerializable(ByVal reader As Global.System.Xml.XmlReader)
        If (Me.DetermineSchemaSerializationMode(reader) = Global.System.Data.SchemaSerializationMode.IncludeSchema) Then
            Me.Reset
            Dim ds As Global.System.Data.DataSet = New Global.System.Data.DataSet()
            ds.ReadXml(reader)
            If (Not (ds.Tables("AnsatzerfassungSelect")) Is Nothing) Then
                MyBase.Tables.Add(New AnsatzerfassungSelectDataTable(ds.Tables("AnsatzerfassungSelect")))
            End If
            Me.DataSetName = ds.DataSetName
            Me.Prefix = ds.Prefix
            Me.Namespace = ds.Namespace
            Me.Locale = ds.Locale
            Me.CaseSensitive = ds.CaseSensitive
            Me.EnforceConstraints = ds.EnforceConstraints
            Me.Merge(ds, false, Global.System.Data.MissingSchemaAction.Add)
            Me.InitVars
        Else
            Me.ReadXml(reader)
            Me.InitVars
        End If
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Protected Overrides Function GetSchemaSerializable() As Global.System.Xml.Schema.XmlSchema
        Dim stream As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream()
        Me.WriteXmlSchema(New Global.System.Xml.XmlTextWriter(stream, Nothing))
        stream.Position = 0
        Return Global.System.Xml.Schema.XmlSchema.Read(New Global.System.Xml.XmlTextReader(stream), Nothing)
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Friend Overloads Sub InitVars()
        Me.InitVars(true)
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Friend Overloads Sub InitVars(ByVal initTable As Boolean)
        Me.tableAnsatzerfassungSelect = CType(MyBase.Tables("AnsatzerfassungSelect"),AnsatzerfassungSelectDataTable)
        If (initTable = true) Then
            If (Not (Me.tableAnsatzerfassungSelect) Is Nothing) Then
                Me.tableAnsatzerfassungSelect.InitVars
            End If
        End If
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Private Sub InitClass()
        Me.DataSetName = "AnsatzerfassungDataSet"
        Me.Prefix = ""
        Me.Namespace = "http://www.softwarehaus.example/AnsatzerfassungDataSet.xsd"
        Me.Locale = New Global.System.Globalization.CultureInfo("en-US")
        Me.EnforceConstraints = true
        Me.SchemaSerializationMode = Global.System.Data.SchemaSerializationMode.IncludeSchema
        Me.tableAnsatzerfassungSelect = New AnsatzerfassungSelectDataTable(false)
        MyBase.Tables.Add(Me.tableAnsatzerfassungSelect)
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Private Function ShouldSerializeAnsatzerfassungSelect() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Private Sub SchemaChanged(ByVal sender As Object, ByVal e As Global.System.ComponentModel.CollectionChangeEventArgs)
        If (e.Action = Global.System.ComponentModel.CollectionChangeAction.Remove) Then
            Me.InitVars
        End If
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Public Shared Function GetTypedDataSetSchema(ByVal xs As Global.System.Xml.Schema.XmlSchemaSet) As Global.System.Xml.Schema.XmlSchemaComplexType
        Dim ds As AnsatzerfassungDataSet = New AnsatzerfassungDataSet()
        Dim type As Global.System.Xml.Schema.XmlSchemaComplexType = New Global.System.Xml.Schema.XmlSchemaComplexType()
        Dim sequence As Global.System.Xml.Schema.XmlSchemaSequence = New Global.System.Xml.Schema.XmlSchemaSequence()
        Dim any As Global.System.Xml.Schema.XmlSchemaAny = New Global.System.Xml.Schema.XmlSchemaAny()
        any.Namespace = ds.Namespace
        sequence.Items.Add(any)
        type.Particle = sequence
        Dim dsSchema As Global.System.Xml.Schema.XmlSchema = ds.GetSchemaSerializable
        If xs.Contains(dsSchema.TargetNamespace) Then
            Dim s1 As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream()
            Dim s2 As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream()
            Try 
                Dim schema As Global.System.Xml.Schema.XmlSchema = Nothing
                dsSchema.Write(s1)
                Dim schemas As Global.System.Collections.IEnumerator = xs.Schemas(dsSchema.TargetNamespace).GetEnumerator
                Do While schemas.MoveNext
                    schema = CType(schemas.Current,Global.System.Xml.Schema.XmlSchema)
                    s2.SetLength(0)
                    schema.Write(s2)
                    If (s1.Length = s2.Length) Then
                        s1.Position = 0
                        s2.Position = 0
                        
                        Do While ((s1.Position <> s1.Length)  _
                                    AndAlso (s1.ReadByte = s2.ReadByte))
                            
                            
                        Loop
                        If (s1.Position = s1.Length) Then
                            Return type
                        End If
                    End If
                    
                Loop
            Finally
                If (Not (s1) Is Nothing) Then
                    s1.Close
                End If
                If (Not (s2) Is Nothing) Then
                    s2.Close
                End If
            End Try
        End If
        xs.Add(dsSchema)
        Return type
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Private Sub InitExpressions()
        Me.AnsatzerfassungSelect.HatErlaeuterungenColumn.Expression = "IIF(ISNULL(Erlaeuterung0, '') = '' AND ISNULL(Erlaeuterung1, '') = '' AND ISNULL(Erlaeuterung2, '') = '' AND ISNULL(Erlaeuterung3, '') = '', '', '●')"
    End Sub
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Public Delegate Sub AnsatzerfassungSelectRowChangeEventHandler(ByVal sender As Object, ByVal e As AnsatzerfassungSelectRowChangeEvent)
    
    <System.Serializable(),  _
     System.Xml.Serialization.XmlSchemaProviderAttribute("GetTypedTableSchema")>  _
    Public Class AnsatzerfassungSelectDataTable
        Inherits Global.System.Data.TypedTableBase(Of AnsatzerfassungSelectRow)
        
        Private columnHaushaltsstelleID As Global.System.Data.DataColumn
        
        Private columnHaushaltsstelleNummer As Global.System.Data.DataColumn
        
        Private columnUnterkontoNummer As Global.System.Data.DataColumn
        
        Private columnOEKostenstelleSortiernummer As Global.System.Data.DataColumn
        
        Private columnKostenstelleNummer As Global.System.Data.DataColumn
        
        Private columnOEKostentraegerSortiernummer As Global.System.Data.DataColumn
        
        Private columnKostentraegergruppeNummer As Global.System.Data.DataColumn
        
        Private columnKostentraegerNummer As Global.System.Data.DataColumn
        
        Private columnBewirtschafterNummer As Global.System.Data.DataColumn
        
        Private columnVerursachendeOENummer As Global.System.Data.DataColumn
        
        Private columnHaushaltsstelleBezeichnung As Global.System.Data.DataColumn
        
        Private columnAnsatz0 As Global.System.Data.DataColumn
        
        Private columnErgebnis0 As Global.System.Data.DataColumn
        
        Private columnAnsatz1 As Global.System.Data.DataColumn
        
        Private columnErgebnis1 As Global.System.Data.DataColumn
        
        Private columnAnsatz2 As Global.System.Data.DataColumn
        
        Private columnAnsatz3 As Global.System.Data.DataColumn
        
        Private columnAnsatz2ID As Global.System.Data.DataColumn
        
        Private columnAnsatz2TS As Global.System.Data.DataColumn
        
        Private columnAnsatz3ID As Global.System.Data.DataColumn
        
        Private columnAnsatz3TS As Global.System.Data.DataColumn
        
        Private columnVorzeichen As Global.System.Data.DataColumn
        
        Private columnIsReadOnly As Global.System.Data.DataColumn
        
        Private columnErlaeuterung0 As Global.System.Data.DataColumn
        
        Private columnErlaeuterung1 As Global.System.Data.DataColumn
        
        Private columnErlaeuterung2 As Global.System.Data.DataColumn
        
        Private columnErlaeuterung3 As Global.System.Data.DataColumn
        
        Private columnErlaeuterung2ID As Global.System.Data.DataColumn
        
        Private columnErlaeuterung2TS As Global.System.Data.DataColumn
        
        Private columnErlaeuterung3ID As Global.System.Data.DataColumn
        
        Private columnErlaeuterung3TS As Global.System.Data.DataColumn
        
        Private columnHatErlaeuterungen As Global.System.Data.DataColumn
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Sub New()
            MyBase.New
            Me.TableName = "AnsatzerfassungSelect"
            Me.BeginInit
            Me.InitClass
            Me.EndInit
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Sub New(ByVal initExpressions As Boolean)
            MyBase.New
            Me.TableName = "AnsatzerfassungSelect"
            Me.BeginInit
            Me.InitClass
            If (initExpressions = true) Then
                Me.InitExpressions
            End If
            Me.EndInit
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New
            Me.TableName = table.TableName
            If (table.CaseSensitive <> table.DataSet.CaseSensitive) Then
                Me.CaseSensitive = table.CaseSensitive
            End If
            If (table.Locale.ToString <> table.DataSet.Locale.ToString) Then
                Me.Locale = table.Locale
            End If
            If (table.Namespace <> table.DataSet.Namespace) Then
                Me.Namespace = table.Namespace
            End If
            Me.Prefix = table.Prefix
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property HaushaltsstelleIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnHaushaltsstelleID
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property HaushaltsstelleNummerColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnHaushaltsstelleNummer
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property UnterkontoNummerColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnUnterkontoNummer
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property OEKostenstelleSortiernummerColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnOEKostenstelleSortiernummer
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property KostenstelleNummerColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnKostenstelleNummer
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property OEKostentraegerSortiernummerColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnOEKostentraegerSortiernummer
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property KostentraegergruppeNummerColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnKostentraegergruppeNummer
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property KostentraegerNummerColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnKostentraegerNummer
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property BewirtschafterNummerColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnBewirtschafterNummer
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property VerursachendeOENummerColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnVerursachendeOENummer
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property HaushaltsstelleBezeichnungColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnHaushaltsstelleBezeichnung
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property Ansatz0Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnAnsatz0
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property Ergebnis0Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnErgebnis0
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property Ansatz1Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnAnsatz1
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property Ergebnis1Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnErgebnis1
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property Ansatz2Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnAnsatz2
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property Ansatz3Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnAnsatz3
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property Ansatz2IDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnAnsatz2ID
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property Ansatz2TSColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnAnsatz2TS
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property Ansatz3IDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnAnsatz3ID
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property Ansatz3TSColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnAnsatz3TS
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property VorzeichenColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnVorzeichen
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property IsReadOnlyColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnIsReadOnly
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property Erlaeuterung0Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnErlaeuterung0
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property Erlaeuterung1Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnErlaeuterung1
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property Erlaeuterung2Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnErlaeuterung2
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property Erlaeuterung3Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnErlaeuterung3
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property Erlaeuterung2IDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnErlaeuterung2ID
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property Erlaeuterung2TSColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnErlaeuterung2TS
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property Erlaeuterung3IDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnErlaeuterung3ID
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property Erlaeuterung3TSColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnErlaeuterung3TS
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property HatErlaeuterungenColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnHatErlaeuterungen
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"),  _
         Global.System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Default ReadOnly Property Item(ByVal index As Integer) As AnsatzerfassungSelectRow
            Get
                Return CType(Me.Rows(index),AnsatzerfassungSelectRow)
            End Get
        End Property
        
        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Event AnsatzerfassungSelectRowChanging As AnsatzerfassungSelectRowChangeEventHandler
        
        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Event AnsatzerfassungSelectRowChanged As AnsatzerfassungSelectRowChangeEventHandler
        
        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Event AnsatzerfassungSelectRowDeleting As AnsatzerfassungSelectRowChangeEventHandler
        
        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Event AnsatzerfassungSelectRowDeleted As AnsatzerfassungSelectRowChangeEventHandler
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Overloads Sub AddAnsatzerfassungSelectRow(ByVal row As AnsatzerfassungSelectRow)
            Me.Rows.Add(row)
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Overloads Function AddAnsatzerfassungSelectRow( _
                    ByVal HaushaltsstelleID As System.Guid,  _
                    ByVal HaushaltsstelleNummer As String,  _
                    ByVal UnterkontoNummer As String,  _
                    ByVal OEKostenstelleSortiernummer As String,  _
                    ByVal KostenstelleNummer As String,  _
                    ByVal OEKostentraegerSortiernummer As String,  _
                    ByVal KostentraegergruppeNummer As String,  _
                    ByVal KostentraegerNummer As String,  _
                    ByVal BewirtschafterNummer As Integer,  _
                    ByVal VerursachendeOENummer As String,  _
                    ByVal HaushaltsstelleBezeichnung As String,  _
                    ByVal Ansatz0 As Decimal,  _
                    ByVal Ergebnis0 As Decimal,  _
                    ByVal Ansatz1 As Decimal,  _
                    ByVal Ergebnis1 As Decimal,  _
                    ByVal Ansatz2 As Decimal,  _
                    ByVal Ansatz3 As Decimal,  _
                    ByVal Ansatz2ID As System.Guid,  _
                    ByVal Ansatz2TS() As Byte,  _
                    ByVal Ansatz3ID As System.Guid,  _
                    ByVal Ansatz3TS() As Byte,  _
                    ByVal Vorzeichen As Short,  _
                    ByVal IsReadOnly As Boolean,  _
                    ByVal Erlaeuterung0 As String,  _
                    ByVal Erlaeuterung1 As String,  _
                    ByVal Erlaeuterung2 As String,  _
                    ByVal Erlaeuterung3 As String,  _
                    ByVal Erlaeuterung2ID As System.Guid,  _
                    ByVal Erlaeuterung2TS() As Byte,  _
                    ByVal Erlaeuterung3ID As System.Guid,  _
                    ByVal Erlaeuterung3TS() As Byte,  _
                    ByVal HatErlaeuterungen As String) As AnsatzerfassungSelectRow
            Dim rowAnsatzerfassungSelectRow As AnsatzerfassungSelectRow = CType(Me.NewRow,AnsatzerfassungSelectRow)
            Dim columnValuesArray() As Object = New Object() {HaushaltsstelleID, HaushaltsstelleNummer, UnterkontoNummer, OEKostenstelleSortiernummer, KostenstelleNummer, OEKostentraegerSortiernummer, KostentraegergruppeNummer, KostentraegerNummer, BewirtschafterNummer, VerursachendeOENummer, HaushaltsstelleBezeichnung, Ansatz0, Ergebnis0, Ansatz1, Ergebnis1, Ansatz2, Ansatz3, Ansatz2ID, Ansatz2TS, Ansatz3ID, Ansatz3TS, Vorzeichen, IsReadOnly, Erlaeuterung0, Erlaeuterung1, Erlaeuterung2, Erlaeuterung3, Erlaeuterung2ID, Erlaeuterung2TS, Erlaeuterung3ID, Erlaeuterung3TS, HatErlaeuterungen}
            rowAnsatzerfassungSelectRow.ItemArray = columnValuesArray
            Me.Rows.Add(rowAnsatzerfassungSelectRow)
            Return rowAnsatzerfassungSelectRow
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Overloads Function AddAnsatzerfassungSelectRow( _
                    ByVal HaushaltsstelleID As System.Guid,  _
                    ByVal HaushaltsstelleNummer As String,  _
                    ByVal UnterkontoNummer As String,  _
                    ByVal OEKostenstelleSortiernummer As String,  _
                    ByVal KostenstelleNummer As String,  _
                    ByVal OEKostentraegerSortiernummer As String,  _
                    ByVal KostentraegergruppeNummer As String,  _
                    ByVal KostentraegerNummer As String,  _
                    ByVal BewirtschafterNummer As Integer,  _
                    ByVal VerursachendeOENummer As String,  _
                    ByVal HaushaltsstelleBezeichnung As String,  _
                    ByVal Ansatz0 As Decimal,  _
                    ByVal Ergebnis0 As Decimal,  _
                    ByVal Ansatz1 As Decimal,  _
                    ByVal Ergebnis1 As Decimal,  _
                    ByVal Ansatz2 As Decimal,  _
                    ByVal Ansatz3 As Decimal,  _
                    ByVal Ansatz2ID As System.Guid,  _
                    ByVal Ansatz2TS() As Byte,  _
                    ByVal Ansatz3ID As System.Guid,  _
                    ByVal Ansatz3TS() As Byte,  _
                    ByVal Vorzeichen As Short,  _
                    ByVal IsReadOnly As Boolean,  _
                    ByVal Erlaeuterung0 As String,  _
                    ByVal Erlaeuterung1 As String,  _
                    ByVal Erlaeuterung2 As String,  _
                    ByVal Erlaeuterung3 As String,  _
                    ByVal Erlaeuterung2ID As System.Guid,  _
                    ByVal Erlaeuterung2TS() As Byte,  _
                    ByVal Erlaeuterung3ID As System.Guid,  _
                    ByVal Erlaeuterung3TS() As Byte) As AnsatzerfassungSelectRow
            Dim rowAnsatzerfassungSelectRow As AnsatzerfassungSelectRow = CType(Me.NewRow,AnsatzerfassungSelectRow)
            Dim columnValuesArray() As Object = New Object() {HaushaltsstelleID, HaushaltsstelleNummer, UnterkontoNummer, OEKostenstelleSortiernummer, KostenstelleNummer, OEKostentraegerSortiernummer, KostentraegergruppeNummer, KostentraegerNummer, BewirtschafterNummer, VerursachendeOENummer, HaushaltsstelleBezeichnung, Ansatz0, Ergebnis0, Ansatz1, Ergebnis1, Ansatz2, Ansatz3, Ansatz2ID, Ansatz2TS, Ansatz3ID, Ansatz3TS, Vorzeichen, IsReadOnly, Erlaeuterung0, Erlaeuterung1, Erlaeuterung2, Erlaeuterung3, Erlaeuterung2ID, Erlaeuterung2TS, Erlaeuterung3ID, Erlaeuterung3TS, Nothing}
            rowAnsatzerfassungSelectRow.ItemArray = columnValuesArray
            Me.Rows.Add(rowAnsatzerfassungSelectRow)
            Return rowAnsatzerfassungSelectRow
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As AnsatzerfassungSelectDataTable = CType(MyBase.Clone,AnsatzerfassungSelectDataTable)
            cln.InitVars
            Return cln
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New AnsatzerfassungSelectDataTable()
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Friend Sub InitVars()
            Me.columnHaushaltsstelleID = MyBase.Columns("HaushaltsstelleID")
            Me.columnHaushaltsstelleNummer = MyBase.Columns("HaushaltsstelleNummer")
            Me.columnUnterkontoNummer = MyBase.Columns("UnterkontoNummer")
            Me.columnOEKostenstelleSortiernummer = MyBase.Columns("OEKostenstelleSortiernummer")
            Me.columnKostenstelleNummer = MyBase.Columns("KostenstelleNummer")
            Me.columnOEKostentraegerSortiernummer = MyBase.Columns("OEKostentraegerSortiernummer")
            Me.columnKostentraegergruppeNummer = MyBase.Columns("KostentraegergruppeNummer")
            Me.columnKostentraegerNummer = MyBase.Columns("KostentraegerNummer")
            Me.columnBewirtschafterNummer = MyBase.Columns("BewirtschafterNummer")
            Me.columnVerursachendeOENummer = MyBase.Columns("VerursachendeOENummer")
            Me.columnHaushaltsstelleBezeichnung = MyBase.Columns("HaushaltsstelleBezeichnung")
            Me.columnAnsatz0 = MyBase.Columns("Ansatz0")
            Me.columnErgebnis0 = MyBase.Columns("Ergebnis0")
            Me.columnAnsatz1 = MyBase.Columns("Ansatz1")
            Me.columnErgebnis1 = MyBase.Columns("Ergebnis1")
            Me.columnAnsatz2 = MyBase.Columns("Ansatz2")
            Me.columnAnsatz3 = MyBase.Columns("Ansatz3")
            Me.columnAnsatz2ID = MyBase.Columns("Ansatz2ID")
            Me.columnAnsatz2TS = MyBase.Columns("Ansatz2TS")
            Me.columnAnsatz3ID = MyBase.Columns("Ansatz3ID")
            Me.columnAnsatz3TS = MyBase.Columns("Ansatz3TS")
            Me.columnVorzeichen = MyBase.Columns("Vorzeichen")
            Me.columnIsReadOnly = MyBase.Columns("IsReadOnly")
            Me.columnErlaeuterung0 = MyBase.Columns("Erlaeuterung0")
            Me.columnErlaeuterung1 = MyBase.Columns("Erlaeuterung1")
            Me.columnErlaeuterung2 = MyBase.Columns("Erlaeuterung2")
            Me.columnErlaeuterung3 = MyBase.Columns("Erlaeuterung3")
            Me.columnErlaeuterung2ID = MyBase.Columns("Erlaeuterung2ID")
            Me.columnErlaeuterung2TS = MyBase.Columns("Erlaeuterung2TS")
            Me.columnErlaeuterung3ID = MyBase.Columns("Erlaeuterung3ID")
            Me.columnErlaeuterung3TS = MyBase.Columns("Erlaeuterung3TS")
            Me.columnHatErlaeuterungen = MyBase.Columns("HatErlaeuterungen")
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Private Sub InitClass()
            Me.columnHaushaltsstelleID = New Global.System.Data.DataColumn("HaushaltsstelleID", GetType(Global.System.Guid), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnHaushaltsstelleID)
            Me.columnHaushaltsstelleNummer = New Global.System.Data.DataColumn("HaushaltsstelleNummer", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnHaushaltsstelleNummer)
            Me.columnUnterkontoNummer = New Global.System.Data.DataColumn("UnterkontoNummer", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnUnterkontoNummer)
            Me.columnOEKostenstelleSortiernummer = New Global.System.Data.DataColumn("OEKostenstelleSortiernummer", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnOEKostenstelleSortiernummer)
            Me.columnKostenstelleNummer = New Global.System.Data.DataColumn("KostenstelleNummer", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnKostenstelleNummer)
            Me.columnOEKostentraegerSortiernummer = New Global.System.Data.DataColumn("OEKostentraegerSortiernummer", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnOEKostentraegerSortiernummer)
            Me.columnKostentraegergruppeNummer = New Global.System.Data.DataColumn("KostentraegergruppeNummer", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnKostentraegergruppeNummer)
            Me.columnKostentraegerNummer = New Global.System.Data.DataColumn("KostentraegerNummer", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnKostentraegerNummer)
            Me.columnBewirtschafterNummer = New Global.System.Data.DataColumn("BewirtschafterNummer", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnBewirtschafterNummer)
            Me.columnVerursachendeOENummer = New Global.System.Data.DataColumn("VerursachendeOENummer", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnVerursachendeOENummer)
            Me.columnHaushaltsstelleBezeichnung = New Global.System.Data.DataColumn("HaushaltsstelleBezeichnung", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnHaushaltsstelleBezeichnung)
            Me.columnAnsatz0 = New Global.System.Data.DataColumn("Ansatz0", GetType(Decimal), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnAnsatz0)
            Me.columnErgebnis0 = New Global.System.Data.DataColumn("Ergebnis0", GetType(Decimal), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnErgebnis0)
            Me.columnAnsatz1 = New Global.System.Data.DataColumn("Ansatz1", GetType(Decimal), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnAnsatz1)
            Me.columnErgebnis1 = New Global.System.Data.DataColumn("Ergebnis1", GetType(Decimal), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnErgebnis1)
            Me.columnAnsatz2 = New Global.System.Data.DataColumn("Ansatz2", GetType(Decimal), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnAnsatz2)
            Me.columnAnsatz3 = New Global.System.Data.DataColumn("Ansatz3", GetType(Decimal), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnAnsatz3)
            Me.columnAnsatz2ID = New Global.System.Data.DataColumn("Ansatz2ID", GetType(Global.System.Guid), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnAnsatz2ID)
            Me.columnAnsatz2TS = New Global.System.Data.DataColumn("Ansatz2TS", GetType(Byte()), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnAnsatz2TS)
            Me.columnAnsatz3ID = New Global.System.Data.DataColumn("Ansatz3ID", GetType(Global.System.Guid), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnAnsatz3ID)
            Me.columnAnsatz3TS = New Global.System.Data.DataColumn("Ansatz3TS", GetType(Byte()), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnAnsatz3TS)
            Me.columnVorzeichen = New Global.System.Data.DataColumn("Vorzeichen", GetType(Short), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnVorzeichen)
            Me.columnIsReadOnly = New Global.System.Data.DataColumn("IsReadOnly", GetType(Boolean), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnIsReadOnly)
            Me.columnErlaeuterung0 = New Global.System.Data.DataColumn("Erlaeuterung0", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnErlaeuterung0)
            Me.columnErlaeuterung1 = New Global.System.Data.DataColumn("Erlaeuterung1", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnErlaeuterung1)
            Me.columnErlaeuterung2 = New Global.System.Data.DataColumn("Erlaeuterung2", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnErlaeuterung2)
            Me.columnErlaeuterung3 = New Global.System.Data.DataColumn("Erlaeuterung3", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnErlaeuterung3)
            Me.columnErlaeuterung2ID = New Global.System.Data.DataColumn("Erlaeuterung2ID", GetType(Global.System.Guid), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnErlaeuterung2ID)
            Me.columnErlaeuterung2TS = New Global.System.Data.DataColumn("Erlaeuterung2TS", GetType(Byte()), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnErlaeuterung2TS)
            Me.columnErlaeuterung3ID = New Global.System.Data.DataColumn("Erlaeuterung3ID", GetType(Global.System.Guid), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnErlaeuterung3ID)
            Me.columnErlaeuterung3TS = New Global.System.Data.DataColumn("Erlaeuterung3TS", GetType(Byte()), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnErlaeuterung3TS)
            Me.columnHatErlaeuterungen = New Global.System.Data.DataColumn("HatErlaeuterungen", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnHatErlaeuterungen)
            Me.columnHaushaltsstelleID.AllowDBNull = false
            Me.columnHaushaltsstelleNummer.ReadOnly = true
            Me.columnUnterkontoNummer.ReadOnly = true
            Me.columnOEKostenstelleSortiernummer.ReadOnly = true
            Me.columnKostenstelleNummer.ReadOnly = true
            Me.columnOEKostentraegerSortiernummer.ReadOnly = true
            Me.columnKostentraegergruppeNummer.ReadOnly = true
            Me.columnKostentraegerNummer.ReadOnly = true
            Me.columnBewirtschafterNummer.ReadOnly = true
            Me.columnVerursachendeOENummer.ReadOnly = true
            Me.columnVerursachendeOENummer.MaxLength = 255
            Me.columnHaushaltsstelleBezeichnung.ReadOnly = true
            Me.columnAnsatz0.ReadOnly = true
            Me.columnErgebnis0.ReadOnly = true
            Me.columnAnsatz1.ReadOnly = true
            Me.columnErgebnis1.ReadOnly = true
            Me.columnVorzeichen.ReadOnly = true
            Me.columnIsReadOnly.AllowDBNull = false
            Me.columnErlaeuterung0.ReadOnly = true
            Me.columnErlaeuterung1.ReadOnly = true
            Me.columnHatErlaeuterungen.ReadOnly = true
            Me.columnHatErlaeuterungen.Caption = "Erl."
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Function NewAnsatzerfassungSelectRow() As AnsatzerfassungSelectRow
            Return CType(Me.NewRow,AnsatzerfassungSelectRow)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New AnsatzerfassungSelectRow(builder)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(AnsatzerfassungSelectRow)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Private Sub InitExpressions()
            Me.HatErlaeuterungenColumn.Expression = "IIF(ISNULL(Erlaeuterung0, '') = '' AND ISNULL(Erlaeuterung1, '') = '' AND ISNULL(E"& _ 
                "rlaeuterung2, '') = '' AND ISNULL(Erlaeuterung3, '') = '', '', '●')"
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Protected Overrides Sub OnRowChanged(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            RaiseEvent AnsatzerfassungSelectRowChanged(Me, New AnsatzerfassungSelectRowChangeEvent(CType(e.Row,AnsatzerfassungSelectRow), e.Action))
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Protected Overrides Sub OnRowChanging(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            RaiseEvent AnsatzerfassungSelectRowChanging(Me, New AnsatzerfassungSelectRowChangeEvent(CType(e.Row,AnsatzerfassungSelectRow), e.Action))
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Protected Overrides Sub OnRowDeleted(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleted(e)
            RaiseEvent AnsatzerfassungSelectRowDeleted(Me, New AnsatzerfassungSelectRowChangeEvent(CType(e.Row,AnsatzerfassungSelectRow), e.Action))
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Protected Overrides Sub OnRowDeleting(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleting(e)
            RaiseEvent AnsatzerfassungSelectRowDeleting(Me, New AnsatzerfassungSelectRowChangeEvent(CType(e.Row,AnsatzerfassungSelectRow), e.Action))
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Sub RemoveAnsatzerfassungSelectRow(ByVal row As AnsatzerfassungSelectRow)
            Me.Rows.Remove(row)
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Shared Function GetTypedTableSchema(ByVal xs As Global.System.Xml.Schema.XmlSchemaSet) As Global.System.Xml.Schema.XmlSchemaComplexType
            Dim type As Global.System.Xml.Schema.XmlSchemaComplexType = New Global.System.Xml.Schema.XmlSchemaComplexType()
            Dim sequence As Global.System.Xml.Schema.XmlSchemaSequence = New Global.System.Xml.Schema.XmlSchemaSequence()
            Dim ds As AnsatzerfassungDataSet = New AnsatzerfassungDataSet()
            Dim any1 As Global.System.Xml.Schema.XmlSchemaAny = New Global.System.Xml.Schema.XmlSchemaAny()
            any1.Namespace = "http://www.w3.org/2001/XMLSchema"
            any1.MinOccurs = New Decimal(0)
            any1.MaxOccurs = Decimal.MaxValue
            any1.ProcessContents = Global.System.Xml.Schema.XmlSchemaContentProcessing.Lax
            sequence.Items.Add(any1)
            Dim any2 As Global.System.Xml.Schema.XmlSchemaAny = New Global.System.Xml.Schema.XmlSchemaAny()
            any2.Namespace = "urn:schemas-microsoft-com:xml-diffgram-v1"
            any2.MinOccurs = New Decimal(1)
            any2.ProcessContents = Global.System.Xml.Schema.XmlSchemaContentProcessing.Lax
            sequence.Items.Add(any2)
            Dim attribute1 As Global.System.Xml.Schema.XmlSchemaAttribute = New Global.System.Xml.Schema.XmlSchemaAttribute()
            attribute1.Name = "namespace"
            attribute1.FixedValue = ds.Namespace
            type.Attributes.Add(attribute1)
            Dim attribute2 As Global.System.Xml.Schema.XmlSchemaAttribute = New Global.System.Xml.Schema.XmlSchemaAttribute()
            attribute2.Name = "tableTypeName"
            attribute2.FixedValue = "AnsatzerfassungSelectDataTable"
            type.Attributes.Add(attribute2)
            type.Particle = sequence
            Dim dsSchema As Global.System.Xml.Schema.XmlSchema = ds.GetSchemaSerializable
            If xs.Contains(dsSchema.TargetNamespace) Then
                Dim s1 As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream()
                Dim s2 As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream()
                Try 
                    Dim schema As Global.System.Xml.Schema.XmlSchema = Nothing
                    dsSchema.Write(s1)
                    Dim schemas As Global.System.Collections.IEnumerator = xs.Schemas(dsSchema.TargetNamespace).GetEnumerator
                    Do While schemas.MoveNext
                        schema = CType(schemas.Current,Global.System.Xml.Schema.XmlSchema)
                        s2.SetLength(0)
                        schema.Write(s2)
                        If (s1.Length = s2.Length) Then
                            s1.Position = 0
                            s2.Position = 0
                            
                            Do While ((s1.Position <> s1.Length)  _
                                        AndAlso (s1.ReadByte = s2.ReadByte))
                                
                                
                            Loop
                            If (s1.Position = s1.Length) Then
                                Return type
                            End If
                        End If
                        
                    Loop
                Finally
                    If (Not (s1) Is Nothing) Then
                        s1.Close
                    End If
                    If (Not (s2) Is Nothing) Then
                        s2.Close
                    End If
                End Try
            End If
            xs.Add(dsSchema)
            Return type
        End Function
    End Class
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Public Class AnsatzerfassungSelectRowChangeEvent
        Inherits Global.System.EventArgs
        
        Private eventRow As AnsatzerfassungSelectRow
        
        Private eventAction As Global.System.Data.DataRowAction
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Sub New(ByVal row As AnsatzerfassungSelectRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.eventRow = row
            Me.eventAction = action
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property Row() As AnsatzerfassungSelectRow
            Get
                Return Me.eventRow
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property Action() As Global.System.Data.DataRowAction
            Get
                Return Me.eventAction
            End Get
        End Property
    End Class
    
    Public Class AnsatzerfassungSelectRow
        Inherits Global.System.Data.DataRow
        
        Private tableAnsatzerfassungSelect As AnsatzerfassungSelectDataTable
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableAnsatzerfassungSelect = CType(Me.Table,AnsatzerfassungSelectDataTable)
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property HaushaltsstelleID() As System.Guid
            Get
                Dim value As Object = Me(Me.tableAnsatzerfassungSelect.HaushaltsstelleIDColumn)
                If (value Is Nothing) Then
                    Return CType(Nothing,System.Guid)
                Else
                    Return CType(value,System.Guid)
                End If
            End Get
            Set
                Me(Me.tableAnsatzerfassungSelect.HaushaltsstelleIDColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property HaushaltsstelleNummer() As String
            Get
                Try 
                    Return CType(Me(Me.tableAnsatzerfassungSelect.HaushaltsstelleNummerColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'HaushaltsstelleNummer' in table 'AnsatzerfassungSelect' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableAnsatzerfassungSelect.HaushaltsstelleNummerColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property UnterkontoNummer() As String
            Get
                Try 
                    Return CType(Me(Me.tableAnsatzerfassungSelect.UnterkontoNummerColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'UnterkontoNummer' in table 'AnsatzerfassungSelect' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableAnsatzerfassungSelect.UnterkontoNummerColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property OEKostenstelleSortiernummer() As String
            Get
                Try 
                    Return CType(Me(Me.tableAnsatzerfassungSelect.OEKostenstelleSortiernummerColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'OEKostenstelleSortiernummer' in table 'AnsatzerfassungSelect' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableAnsatzerfassungSelect.OEKostenstelleSortiernummerColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property KostenstelleNummer() As String
            Get
                Try 
                    Return CType(Me(Me.tableAnsatzerfassungSelect.KostenstelleNummerColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'KostenstelleNummer' in table 'AnsatzerfassungSelect' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableAnsatzerfassungSelect.KostenstelleNummerColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property OEKostentraegerSortiernummer() As String
            Get
                Try 
                    Return CType(Me(Me.tableAnsatzerfassungSelect.OEKostentraegerSortiernummerColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'OEKostentraegerSortiernummer' in table 'AnsatzerfassungSelect' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableAnsatzerfassungSelect.OEKostentraegerSortiernummerColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property KostentraegergruppeNummer() As String
            Get
                Try 
                    Return CType(Me(Me.tableAnsatzerfassungSelect.KostentraegergruppeNummerColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'KostentraegergruppeNummer' in table 'AnsatzerfassungSelect' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableAnsatzerfassungSelect.KostentraegergruppeNummerColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property KostentraegerNummer() As String
            Get
                Try 
                    Return CType(Me(Me.tableAnsatzerfassungSelect.KostentraegerNummerColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'KostentraegerNummer' in table 'AnsatzerfassungSelect' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableAnsatzerfassungSelect.KostentraegerNummerColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property BewirtschafterNummer() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableAnsatzerfassungSelect.BewirtschafterNummerColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'BewirtschafterNummer' in table 'AnsatzerfassungSelect' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableAnsatzerfassungSelect.BewirtschafterNummerColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property VerursachendeOENummer() As String
            Get
                Try 
                    Return CType(Me(Me.tableAnsatzerfassungSelect.VerursachendeOENummerColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'VerursachendeOENummer' in table 'AnsatzerfassungSelect' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableAnsatzerfassungSelect.VerursachendeOENummerColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property HaushaltsstelleBezeichnung() As String
            Get
                Try 
                    Return CType(Me(Me.tableAnsatzerfassungSelect.HaushaltsstelleBezeichnungColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'HaushaltsstelleBezeichnung' in table 'AnsatzerfassungSelect' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableAnsatzerfassungSelect.HaushaltsstelleBezeichnungColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property Ansatz0() As Decimal
            Get
                Try 
                    Return CType(Me(Me.tableAnsatzerfassungSelect.Ansatz0Column),Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Ansatz0' in table 'AnsatzerfassungSelect' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableAnsatzerfassungSelect.Ansatz0Column) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property Ergebnis0() As Decimal
            Get
                Try 
                    Return CType(Me(Me.tableAnsatzerfassungSelect.Ergebnis0Column),Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Ergebnis0' in table 'AnsatzerfassungSelect' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableAnsatzerfassungSelect.Ergebnis0Column) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property Ansatz1() As Decimal
            Get
                Try 
                    Return CType(Me(Me.tableAnsatzerfassungSelect.Ansatz1Column),Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Ansatz1' in table 'AnsatzerfassungSelect' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableAnsatzerfassungSelect.Ansatz1Column) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property Ergebnis1() As Decimal
            Get
                Try 
                    Return CType(Me(Me.tableAnsatzerfassungSelect.Ergebnis1Column),Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Ergebnis1' in table 'AnsatzerfassungSelect' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableAnsatzerfassungSelect.Ergebnis1Column) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property Ansatz2() As Decimal
            Get
                Try 
                    Return CType(Me(Me.tableAnsatzerfassungSelect.Ansatz2Column),Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Ansatz2' in table 'AnsatzerfassungSelect' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableAnsatzerfassungSelect.Ansatz2Column) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property Ansatz3() As Decimal
            Get
                Try 
                    Return CType(Me(Me.tableAnsatzerfassungSelect.Ansatz3Column),Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Ansatz3' in table 'AnsatzerfassungSelect' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableAnsatzerfassungSelect.Ansatz3Column) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property Ansatz2ID() As System.Guid
            Get
                Try 
                    Dim value As Object = Me(Me.tableAnsatzerfassungSelect.Ansatz2IDColumn)
                    If (value Is Nothing) Then
                        Return CType(Nothing,System.Guid)
                    Else
                        Return CType(value,System.Guid)
                    End If
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Ansatz2ID' in table 'AnsatzerfassungSelect' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableAnsatzerfassungSelect.Ansatz2IDColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property Ansatz2TS() As Byte()
            Get
                Try 
                    Return CType(Me(Me.tableAnsatzerfassungSelect.Ansatz2TSColumn),Byte())
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Ansatz2TS' in table 'AnsatzerfassungSelect' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableAnsatzerfassungSelect.Ansatz2TSColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property Ansatz3ID() As System.Guid
            Get
                Try 
                    Dim value As Object = Me(Me.tableAnsatzerfassungSelect.Ansatz3IDColumn)
                    If (value Is Nothing) Then
                        Return CType(Nothing,System.Guid)
                    Else
                        Return CType(value,System.Guid)
                    End If
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Ansatz3ID' in table 'AnsatzerfassungSelect' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableAnsatzerfassungSelect.Ansatz3IDColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property Ansatz3TS() As Byte()
            Get
                Try 
                    Return CType(Me(Me.tableAnsatzerfassungSelect.Ansatz3TSColumn),Byte())
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Ansatz3TS' in table 'AnsatzerfassungSelect' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableAnsatzerfassungSelect.Ansatz3TSColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property Vorzeichen() As Short
            Get
                Try 
                    Return CType(Me(Me.tableAnsatzerfassungSelect.VorzeichenColumn),Short)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Vorzeichen' in table 'AnsatzerfassungSelect' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableAnsatzerfassungSelect.VorzeichenColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property IsReadOnly() As Boolean
            Get
                Return CType(Me(Me.tableAnsatzerfassungSelect.IsReadOnlyColumn),Boolean)
            End Get
            Set
                Me(Me.tableAnsatzerfassungSelect.IsReadOnlyColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property Erlaeuterung0() As String
            Get
                If Me.IsErlaeuterung0Null Then
                    Return String.Empty
                Else
                    Return CType(Me(Me.tableAnsatzerfassungSelect.Erlaeuterung0Column),String)
                End If
            End Get
            Set
                Me(Me.tableAnsatzerfassungSelect.Erlaeuterung0Column) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property Erlaeuterung1() As String
            Get
                If Me.IsErlaeuterung1Null Then
                    Return String.Empty
                Else
                    Return CType(Me(Me.tableAnsatzerfassungSelect.Erlaeuterung1Column),String)
                End If
            End Get
            Set
                Me(Me.tableAnsatzerfassungSelect.Erlaeuterung1Column) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property Erlaeuterung2() As String
            Get
                If Me.IsErlaeuterung2Null Then
                    Return String.Empty
                Else
                    Return CType(Me(Me.tableAnsatzerfassungSelect.Erlaeuterung2Column),String)
                End If
            End Get
            Set
                Me(Me.tableAnsatzerfassungSelect.Erlaeuterung2Column) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property Erlaeuterung3() As String
            Get
                If Me.IsErlaeuterung3Null Then
                    Return String.Empty
                Else
                    Return CType(Me(Me.tableAnsatzerfassungSelect.Erlaeuterung3Column),String)
                End If
            End Get
            Set
                Me(Me.tableAnsatzerfassungSelect.Erlaeuterung3Column) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property Erlaeuterung2ID() As System.Guid
            Get
                Try 
                    Dim value As Object = Me(Me.tableAnsatzerfassungSelect.Erlaeuterung2IDColumn)
                    If (value Is Nothing) Then
                        Return CType(Nothing,System.Guid)
                    Else
                        Return CType(value,System.Guid)
                    End If
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Erlaeuterung2ID' in table 'AnsatzerfassungSelect' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableAnsatzerfassungSelect.Erlaeuterung2IDColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property Erlaeuterung2TS() As Byte()
            Get
                Try 
                    Return CType(Me(Me.tableAnsatzerfassungSelect.Erlaeuterung2TSColumn),Byte())
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Erlaeuterung2TS' in table 'AnsatzerfassungSelect' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableAnsatzerfassungSelect.Erlaeuterung2TSColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property Erlaeuterung3ID() As System.Guid
            Get
                Try 
                    Dim value As Object = Me(Me.tableAnsatzerfassungSelect.Erlaeuterung3IDColumn)
                    If (value Is Nothing) Then
                        Return CType(Nothing,System.Guid)
                    Else
                        Return CType(value,System.Guid)
                    End If
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Erlaeuterung3ID' in table 'AnsatzerfassungSelect' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableAnsatzerfassungSelect.Erlaeuterung3IDColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property Erlaeuterung3TS() As Byte()
            Get
                Try 
                    Return CType(Me(Me.tableAnsatzerfassungSelect.Erlaeuterung3TSColumn),Byte())
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Erlaeuterung3TS' in table 'AnsatzerfassungSelect' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableAnsatzerfassungSelect.Erlaeuterung3TSColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property HatErlaeuterungen() As String
            Get
                Try 
                    Return CType(Me(Me.tableAnsatzerfassungSelect.HatErlaeuterungenColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'HatErlaeuterungen' in table 'AnsatzerfassungSelect' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableAnsatzerfassungSelect.HatErlaeuterungenColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Function IsHaushaltsstelleNummerNull() As Boolean
            Return Me.IsNull(Me.tableAnsatzerfassungSelect.HaushaltsstelleNummerColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Sub SetHaushaltsstelleNummerNull()
            Me(Me.tableAnsatzerfassungSelect.HaushaltsstelleNummerColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Function IsUnterkontoNummerNull() As Boolean
            Return Me.IsNull(Me.tableAnsatzerfassungSelect.UnterkontoNummerColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Sub SetUnterkontoNummerNull()
            Me(Me.tableAnsatzerfassungSelect.UnterkontoNummerColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Function IsOEKostenstelleSortiernummerNull() As Boolean
            Return Me.IsNull(Me.tableAnsatzerfassungSelect.OEKostenstelleSortiernummerColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Sub SetOEKostenstelleSortiernummerNull()
            Me(Me.tableAnsatzerfassungSelect.OEKostenstelleSortiernummerColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Function IsKostenstelleNummerNull() As Boolean
            Return Me.IsNull(Me.tableAnsatzerfassungSelect.KostenstelleNummerColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Sub SetKostenstelleNummerNull()
            Me(Me.tableAnsatzerfassungSelect.KostenstelleNummerColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Function IsOEKostentraegerSortiernummerNull() As Boolean
            Return Me.IsNull(Me.tableAnsatzerfassungSelect.OEKostentraegerSortiernummerColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Sub SetOEKostentraegerSortiernummerNull()
            Me(Me.tableAnsatzerfassungSelect.OEKostentraegerSortiernummerColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Function IsKostentraegergruppeNummerNull() As Boolean
            Return Me.IsNull(Me.tableAnsatzerfassungSelect.KostentraegergruppeNummerColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Sub SetKostentraegergruppeNummerNull()
            Me(Me.tableAnsatzerfassungSelect.KostentraegergruppeNummerColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Function IsKostentraegerNummerNull() As Boolean
            Return Me.IsNull(Me.tableAnsatzerfassungSelect.KostentraegerNummerColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Sub SetKostentraegerNummerNull()
            Me(Me.tableAnsatzerfassungSelect.KostentraegerNummerColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Function IsBewirtschafterNummerNull() As Boolean
            Return Me.IsNull(Me.tableAnsatzerfassungSelect.BewirtschafterNummerColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Sub SetBewirtschafterNummerNull()
            Me(Me.tableAnsatzerfassungSelect.BewirtschafterNummerColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Function IsVerursachendeOENummerNull() As Boolean
            Return Me.IsNull(Me.tableAnsatzerfassungSelect.VerursachendeOENummerColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Sub SetVerursachendeOENummerNull()
            Me(Me.tableAnsatzerfassungSelect.VerursachendeOENummerColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Function IsHaushaltsstelleBezeichnungNull() As Boolean
            Return Me.IsNull(Me.tableAnsatzerfassungSelect.HaushaltsstelleBezeichnungColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Sub SetHaushaltsstelleBezeichnungNull()
            Me(Me.tableAnsatzerfassungSelect.HaushaltsstelleBezeichnungColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Function IsAnsatz0Null() As Boolean
            Return Me.IsNull(Me.tableAnsatzerfassungSelect.Ansatz0Column)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Sub SetAnsatz0Null()
            Me(Me.tableAnsatzerfassungSelect.Ansatz0Column) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Function IsErgebnis0Null() As Boolean
            Return Me.IsNull(Me.tableAnsatzerfassungSelect.Ergebnis0Column)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Sub SetErgebnis0Null()
            Me(Me.tableAnsatzerfassungSelect.Ergebnis0Column) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Function IsAnsatz1Null() As Boolean
            Return Me.IsNull(Me.tableAnsatzerfassungSelect.Ansatz1Column)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Sub SetAnsatz1Null()
            Me(Me.tableAnsatzerfassungSelect.Ansatz1Column) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Function IsErgebnis1Null() As Boolean
            Return Me.IsNull(Me.tableAnsatzerfassungSelect.Ergebnis1Column)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Sub SetErgebnis1Null()
            Me(Me.tableAnsatzerfassungSelect.Ergebnis1Column) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Function IsAnsatz2Null() As Boolean
            Return Me.IsNull(Me.tableAnsatzerfassungSelect.Ansatz2Column)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Sub SetAnsatz2Null()
            Me(Me.tableAnsatzerfassungSelect.Ansatz2Column) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Function IsAnsatz3Null() As Boolean
            Return Me.IsNull(Me.tableAnsatzerfassungSelect.Ansatz3Column)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Sub SetAnsatz3Null()
            Me(Me.tableAnsatzerfassungSelect.Ansatz3Column) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Function IsAnsatz2IDNull() As Boolean
            Return Me.IsNull(Me.tableAnsatzerfassungSelect.Ansatz2IDColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Sub SetAnsatz2IDNull()
            Me(Me.tableAnsatzerfassungSelect.Ansatz2IDColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Function IsAnsatz2TSNull() As Boolean
            Return Me.IsNull(Me.tableAnsatzerfassungSelect.Ansatz2TSColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Sub SetAnsatz2TSNull()
            Me(Me.tableAnsatzerfassungSelect.Ansatz2TSColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Function IsAnsatz3IDNull() As Boolean
            Return Me.IsNull(Me.tableAnsatzerfassungSelect.Ansatz3IDColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Sub SetAnsatz3IDNull()
            Me(Me.tableAnsatzerfassungSelect.Ansatz3IDColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Function IsAnsatz3TSNull() As Boolean
            Return Me.IsNull(Me.tableAnsatzerfassungSelect.Ansatz3TSColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Sub SetAnsatz3TSNull()
            Me(Me.tableAnsatzerfassungSelect.Ansatz3TSColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Function IsVorzeichenNull() As Boolean
            Return Me.IsNull(Me.tableAnsatzerfassungSelect.VorzeichenColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Sub SetVorzeichenNull()
            Me(Me.tableAnsatzerfassungSelect.VorzeichenColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Function IsErlaeuterung0Null() As Boolean
            Return Me.IsNull(Me.tableAnsatzerfassungSelect.Erlaeuterung0Column)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Sub SetErlaeuterung0Null()
            Me(Me.tableAnsatzerfassungSelect.Erlaeuterung0Column) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Function IsErlaeuterung1Null() As Boolean
            Return Me.IsNull(Me.tableAnsatzerfassungSelect.Erlaeuterung1Column)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Sub SetErlaeuterung1Null()
            Me(Me.tableAnsatzerfassungSelect.Erlaeuterung1Column) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Function IsErlaeuterung2Null() As Boolean
            Return Me.IsNull(Me.tableAnsatzerfassungSelect.Erlaeuterung2Column)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Sub SetErlaeuterung2Null()
            Me(Me.tableAnsatzerfassungSelect.Erlaeuterung2Column) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Function IsErlaeuterung3Null() As Boolean
            Return Me.IsNull(Me.tableAnsatzerfassungSelect.Erlaeuterung3Column)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Sub SetErlaeuterung3Null()
            Me(Me.tableAnsatzerfassungSelect.Erlaeuterung3Column) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Function IsErlaeuterung2IDNull() As Boolean
            Return Me.IsNull(Me.tableAnsatzerfassungSelect.Erlaeuterung2IDColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Sub SetErlaeuterung2IDNull()
            Me(Me.tableAnsatzerfassungSelect.Erlaeuterung2IDColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Function IsErlaeuterung2TSNull() As Boolean
            Return Me.IsNull(Me.tableAnsatzerfassungSelect.Erlaeuterung2TSColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Sub SetErlaeuterung2TSNull()
            Me(Me.tableAnsatzerfassungSelect.Erlaeuterung2TSColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Function IsErlaeuterung3IDNull() As Boolean
            Return Me.IsNull(Me.tableAnsatzerfassungSelect.Erlaeuterung3IDColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Sub SetErlaeuterung3IDNull()
            Me(Me.tableAnsatzerfassungSelect.Erlaeuterung3IDColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Function IsErlaeuterung3TSNull() As Boolean
            Return Me.IsNull(Me.tableAnsatzerfassungSelect.Erlaeuterung3TSColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Sub SetErlaeuterung3TSNull()
            Me(Me.tableAnsatzerfassungSelect.Erlaeuterung3TSColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Function IsHatErlaeuterungenNull() As Boolean
            Return Me.IsNull(Me.tableAnsatzerfassungSelect.HatErlaeuterungenColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Sub SetHatErlaeuterungenNull()
            Me(Me.tableAnsatzerfassungSelect.HatErlaeuterungenColumn) = Global.System.Convert.DBNull
        End Sub
    End Class
    
End Class
