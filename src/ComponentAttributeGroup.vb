' Models one compositor for the generator. Its attribute table maps names to strings, except for
' the SpecifiedItems entry, which holds an ArrayList. Two further sorted tables hold passthrough
' properties as PassthroughValue objects and record-info entries as RecordInfoValue objects. Typed
' query, select, join, order-by, filter and cluster data sit alongside them. Type-driven
' predicates such as IsSecurable, IsEventProducer and IsPassthroughAttributesAllowed read the Type
' attribute and throw if it was never set. Rename helpers rewrite field and control names inside
' the query Hashtables and join objects in place. Clone rebuilds a copy through the same public
' create methods.
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports System.ComponentModel.Design
Imports System.Reflection
Imports BaseClasses
Imports ComponentDefinitionTypes


Public Class ComponentAttributeGroup

    ''' <summary>
    ''' Filled only by callers through SubstitutionVariables; CreateSubstitutionVariables builds an
    ''' array but does not store it here.
    ''' </summary>
    Private _substitutionVars As Generated.SubstitutionsTypeVariable()

    ''' <summary>
    ''' Passthrough properties list which contains pre-execute properties plus hints to
    ''' do the runtime evaluation and determines if a property is pre-execute or post-execute.
    ''' The properties can also be pushed down to UI control dynamically.
    ''' </summary>
    Private _PassthroughList As New SortedList(0)

    ''' <summary>
    ''' The field information list which maybe generated from Database Table or stored procedure structure
    ''' depends on different implementation providers. It is just an display list and can be 
    ''' converted into _PassthroughList or UI controls dynamically.
    ''' </summary>
    Private _RecordInfoList As New SortedList(0)

    ''' <summary>
    ''' The list of all the attribute names in this compositor
    ''' </summary>
    Private attributes As New SortedList(0)
    ''' <summary>
    ''' Plain storage exposed through MarriageApplyTo; nothing in this class reads it.
    ''' </summary>
    Private _marriageApplyTo As String()
    Private _queryDefinition As QueryDefinition
    Private _selects As Generated.SelectType()
    Private _joins As Generated.JoinsListType()
    Private _orderBys As Generated.OrderByType()
    Private _controlsToFilter As Generated.ControlToFilterType()
    Private _cluster As Generated.ClusterType
    ''' <summary>
    ''' Each entry is a Hashtable shaped as AddQuery builds it. It holds "ForeignKeyName" plus
    ''' "LeftQueryContent" and "RightQueryContent" Hashtables, each with Type, Prefix and Suffix.
    ''' The getters below read only the first entry for single values and every entry for suffixes.
    ''' </summary>
    Public querys As ArrayList

    ''' <summary>
    ''' Returned as the live list by GetAllEventBindings, so callers add bindings directly to it.
    ''' </summary>
    Public eventBindings As New ArrayList(0)

    ''' <summary>
    ''' A backward-pointing reference to the page that owns this compositor model.
    ''' </summary>
    Private componentDef As ComponentDefinition

#Region " New Constructor "
    ''' <summary>
    ''' Create with reference to owning ComponentDefinition.
    ''' </summary>
    Public Sub New(ByVal compDef As ComponentDefinition)
        ' Only the owner is set, so no Name or Type attribute exists yet. Name, ToString and the
        ' Type-based predicates throw until those attributes are created.
        componentDef = compDef
    End Sub

    ''' <summary>
    ''' Create with a name and a compositor type.
    ''' </summary>
    ''' <param name="compositorName">Name of the compositor</param>
    ''' <param name="compositorType">Type of the compositor</param>
    Public Sub New(ByVal compositorName As String, ByVal compositorType As String)

        ' Name is stored first, so it exists before the Type check below can throw.
        CreateOrUpdateAttribute("Name", compositorName)

        ' Matching ignores case, but the stored value uses the canonical spelling, so "textbox" is
        ' saved as "TextBox". "Any" is stored as "UserControl". Any other string throws, so every
        ' compositor built this way carries a recognised Type.
        Dim compType As String = compositorType.ToLowerInvariant()
        If compType = "Button".ToLowerInvariant() Then
            CreateOrUpdateAttribute("Type", "Button")
        ElseIf compType = "CategoryFilter".ToLowerInvariant() Then
            CreateOrUpdateAttribute("Type", "CategoryFilter")
        ElseIf compType = "DateFilter".ToLowerInvariant() Then
            CreateOrUpdateAttribute("Type", "DateFilter")
        ElseIf compType = "FieldFilter".ToLowerInvariant() Then
            CreateOrUpdateAttribute("Type", "FieldFilter")
        ElseIf compType = "FieldLabel".ToLowerInvariant() Then
            CreateOrUpdateAttribute("Type", "FieldLabel")
        ElseIf compType = "FieldSort".ToLowerInvariant() Then
            CreateOrUpdateAttribute("Type", "FieldSort")
        ElseIf compType = "FieldStatistic".ToLowerInvariant() Then
            CreateOrUpdateAttribute("Type", "FieldStatistic")
        ElseIf compType = "FieldValue".ToLowerInvariant() Then
            CreateOrUpdateAttribute("Type", "FieldValue")
        ElseIf compType = "Footer".ToLowerInvariant() Then
            CreateOrUpdateAttribute("Type", "Footer")
        ElseIf compType = "Group".ToLowerInvariant() Then
            CreateOrUpdateAttribute("Type", "Group")
        ElseIf compType = "Header".ToLowerInvariant() Then
            CreateOrUpdateAttribute("Type", "Header")
        ElseIf compType = "Html".ToLowerInvariant() Then
            CreateOrUpdateAttribute("Type", "Html")
        ElseIf compType = "HyperLink".ToLowerInvariant() Then
            CreateOrUpdateAttribute("Type", "HyperLink")
        ElseIf compType = "Image".ToLowerInvariant() Then
            CreateOrUpdateAttribute("Type", "Image")
        ElseIf compType = "ImageButton".ToLowerInvariant() Then
            CreateOrUpdateAttribute("Type", "ImageButton")
        ElseIf compType = "Label".ToLowerInvariant() Then
            CreateOrUpdateAttribute("Type", "Label")
        ElseIf compType = "LinkButton".ToLowerInvariant() Then
            CreateOrUpdateAttribute("Type", "LinkButton")
        ElseIf compType = "Literal".ToLowerInvariant() Then
            CreateOrUpdateAttribute("Type", "Literal")
        ElseIf compType = "Menu".ToLowerInvariant() Then
            CreateOrUpdateAttribute("Type", "Menu")
        ElseIf compType = "Pagination".ToLowerInvariant() Then
            CreateOrUpdateAttribute("Type", "Pagination")
        ElseIf compType = "DatePagination".ToLowerInvariant() Then
            CreateOrUpdateAttribute("Type", "DatePagination")
        ElseIf compType = "PagingControl".ToLowerInvariant() Then
            CreateOrUpdateAttribute("Type", "PagingControl")
        ElseIf compType = "PushButton".ToLowerInvariant() Then
            CreateOrUpdateAttribute("Type", "PushButton")
        ElseIf compType = "RangeFilter".ToLowerInvariant() Then
            CreateOrUpdateAttribute("Type", "RangeFilter")
        ElseIf compType = "Record".ToLowerInvariant() Then
            CreateOrUpdateAttribute("Type", "Record")
        ElseIf compType = "Search".ToLowerInvariant() Then
            CreateOrUpdateAttribute("Type", "Search")
        ElseIf compType = "SearchFilter".ToLowerInvariant() Then
            CreateOrUpdateAttribute("Type", "SearchFilter")
        ElseIf compType = "Selection".ToLowerInvariant() Then
            CreateOrUpdateAttribute("Type", "Selection")
        ElseIf compType = "Table".ToLowerInvariant() Then
            CreateOrUpdateAttribute("Type", "Table")
        ElseIf compType = "TableStatistic".ToLowerInvariant() Then
            CreateOrUpdateAttribute("Type", "TableStatistic")
        ElseIf compType = "Text".ToLowerInvariant() Then
            CreateOrUpdateAttribute("Type", "Text")
        ElseIf compType = "TextBox".ToLowerInvariant() Then
            CreateOrUpdateAttribute("Type", "TextBox")
        ElseIf compType = "Any".ToLowerInvariant() Then
            CreateOrUpdateAttribute("Type", "UserControl")
        ElseIf compType = "UserControl".ToLowerInvariant() Then
            CreateOrUpdateAttribute("Type", "UserControl")
        ElseIf compType = "ParameterBinding".ToLowerInvariant() Then
            CreateOrUpdateAttribute("Type", "ParameterBinding")
        ElseIf compType = "TabContainer".ToLowerInvariant() Then
            CreateOrUpdateAttribute("Type", "TabContainer")
        ElseIf compType = "TabPanel".ToLowerInvariant() Then
            CreateOrUpdateAttribute("Type", "TabPanel")
        ElseIf compType = "UpdatePanel".ToLowerInvariant() Then
            CreateOrUpdateAttribute("Type", "UpdatePanel")
        ElseIf compType = "DataSource".ToLowerInvariant() Then
            CreateOrUpdateAttribute("Type", "DataSource")
        ElseIf compType = "Aspx".ToLowerInvariant() Then
            CreateOrUpdateAttribute("Type", "Aspx")
        ElseIf compType = "OrderSort".ToLowerInvariant Then
            CreateOrUpdateAttribute("Type", "OrderSort")
        ElseIf compType = "CustomControl".ToLowerInvariant Then
            CreateOrUpdateAttribute("Type", "CustomControl")
        Else
            ' The message carries the caller's original spelling, not the lower-cased copy.
            Throw New Exception("ComponentAttributeGroup.New(name,type): Invalid compositor type:" & compositorType)
        End If

    End Sub
#End Region

#Region "Serialization I/O"
    ' Refer to http://www.java2s.com/Code/VB/XML/XMLSerializationandReconstituteUsingXmlSerializerandXmlDeserializer.htm
    ' for implementation notes.
    Public Shared Function GetFromString(ByVal str As String) As ComponentAttributeGroup

        ' XmlSerializer maps the XML elements of str onto a ComponentAttributeGroup instance. The
        ' StringReader is closed only after Deserialize returns.
        Dim t As Type = GetType(ComponentAttributeGroup)
        Dim serializer As XmlSerializer = New XmlSerializer(t)
        Dim r As StringReader = New StringReader(str)
        GetFromString = CType(serializer.Deserialize(r), ComponentAttributeGroup)
        r.Close()

    End Function

    ''' <summary>
    ''' Builds the copy through the (name, type) constructor, then re-adds the attributes,
    ''' passthrough entries and the where-clause part of the query definition. Other members such as
    ''' Joins, Selects and querys are not carried over. A Type outside the constructor's list makes
    ''' the constructor throw.
    ''' </summary>
    Public Function Clone() As ComponentAttributeGroup
        Dim type As String = ""

        ' The guarded read avoids the exception GetAttribute raises for a missing Type.
        If IsAttributePresent(ComponentAttributeType.Type) Then
            type = GetAttribute(ComponentAttributeType.Type)
        End If

        Clone = New ComponentAttributeGroup(Me.Name, type)

        If Me.attributes IsNot Nothing Then
            ' Name and Type come round again here and simply overwrite what the constructor
            ' stored.
            Dim en As IDictionaryEnumerator = Me.attributes.GetEnumerator
            Do While en.MoveNext()
                ' SpecifiedItems holds a list, which the clone gets a copy of.
                If TypeOf en.Value Is ArrayList Then
                    ' The list is copied, so adding to or removing from the clone's list leaves
                    ' the source alone. The elements themselves are still shared.
                    Clone.CreateOrUpdateFVEnumerations(New ArrayList(CType(en.Value, ArrayList)))
                Else
                    ' Every non-list value is stored as its ToString text.
                    Clone.CreateOrUpdateAttribute(en.Key.ToString, en.Value.ToString)
                End If
            Loop
        End If

        If Me.PassthroughList IsNot Nothing Then
            Dim en As IDictionaryEnumerator = Me.PassthroughList.GetEnumerator()
            Do While en.MoveNext()
                Dim value As PassthroughValue = CType(en.Value, PassthroughValue)
                ' Each entry is re-added from its value and type rather than by sharing the
                ' source's SortedList. The two groups therefore keep separate passthrough tables.
                Clone.AddOrModifyProperty(en.Key.ToString, value.Value, value.Type, False)
            Loop
        End If

        ' Only a definition with where clauses is copied; one without them leaves
        ' Clone.QueryDefinition as Nothing.
        If Me.QueryDefinition IsNot Nothing AndAlso Me.QueryDefinition.whereClauses IsNot Nothing Then
            Dim en As IDictionaryEnumerator = Me.QueryDefinition.whereClauses.GetEnumerator
            Clone.QueryDefinition = New QueryDefinition
            Clone.QueryDefinition.Description = Me.QueryDefinition.Description
            ' Shallow copy: the clone gets its own alias list, but the alias values are shared.
            Clone.QueryDefinition.tableAliases = New SortedList(Me.QueryDefinition.tableAliases)
            Clone.QueryDefinition.whereClauses = New SortedList
            Do While en.MoveNext()
                Dim key As String = en.Key.ToString()
                ' Each where clause is a Hashtable that is copied one level deep, so changing keys
                ' in the clone's clause does not touch the source.
                Dim val As New Hashtable(CType(en.Value, Hashtable))
                Clone.QueryDefinition.whereClauses.Add(key, val)
            Loop
        End If
    End Function

#End Region

#Region " Compositor attributes maskers "

    ''' <summary>
    ''' Details whether attribute is present in a component
    ''' </summary>
    ''' <param name="name">Name of the attribute</param>
    ''' <returns>True if the attribute is present</returns>
    Public Function IsAttributePresent(ByVal name As String) As Boolean
        ' Exact key lookup in the attribute SortedList, using its default comparer, so "name" and
        ' "Name" are different keys.
        IsAttributePresent = attributes.ContainsKey(name)
    End Function

    ''' <summary>
    ''' Unlike CreateOrUpdateAttribute, this never adds: for an unknown name it returns False and
    ''' leaves the table unchanged.
    ''' </summary>
    Public Function UpdateAttribute(ByVal name As String, ByVal value As String) As Boolean
        If IsAttributePresent(name) Then
            attributes(name) = value
            Return True
        End If
        Return False
    End Function

#Region "CreateOrUpdateAttribute"
    Public Function CreateOrUpdateAttribute(ByVal name As String, ByVal value As Generated.PaginationType) As Boolean
        ' Each enum overload stores the enum member's name, not its number, so a value read back
        ' through GetAttribute is that name string.
        Return CreateOrUpdateAttribute(name, [Enum].GetName(GetType(Generated.PaginationType), value))
    End Function

    Public Function CreateOrUpdateAttribute(ByVal name As String, ByVal value As Generated.FieldStatisticScope) As Boolean
        Return CreateOrUpdateAttribute(name, [Enum].GetName(GetType(Generated.FieldStatisticScope), value))
    End Function

    Public Function CreateOrUpdateAttribute(ByVal name As String, ByVal value As Generated.FieldStatisticType) As Boolean
        Return CreateOrUpdateAttribute(name, [Enum].GetName(GetType(Generated.FieldStatisticType), value))
    End Function

    Public Function CreateOrUpdateAttribute(ByVal name As String, ByVal value As Generated.FieldValueStyleType) As Boolean
        Return CreateOrUpdateAttribute(name, [Enum].GetName(GetType(Generated.FieldValueStyleType), value))
    End Function

    Public Function CreateOrUpdateAttribute(ByVal name As String, ByVal value As Generated.ComponentType) As Boolean
        Return CreateOrUpdateAttribute(name, [Enum].GetName(GetType(Generated.ComponentType), value))
    End Function

    Public Function CreateOrUpdateAttribute(ByVal name As String, ByVal value As Generated.ComponentSubType) As Boolean
        Return CreateOrUpdateAttribute(name, [Enum].GetName(GetType(Generated.ComponentSubType), value))
    End Function

    ''' <summary>
    ''' If an attribute exists, the value is updated, else a new attribute is created
    ''' </summary>
    ''' <param name="name">Name of the attribute</param>
    ''' <param name="value">Value of the attribute</param>
    Public Function CreateOrUpdateAttribute(ByVal name As String, ByVal value As String) As Boolean
        ' Both branches end in the same table state; the check only chooses between assigning and
        ' Add, because Add throws on an existing key.
        If IsAttributePresent(name) Then
            attributes(name) = value
        Else
            attributes.Add(name, value)
        End If
        ' Always True, so callers cannot use the result to tell an update from a create.
        Return True
    End Function


    ''' <summary>
    ''' Produces one array element per entry of substBindings, in that Hashtable's enumeration
    ''' order. An empty table gives a zero-length array, because the bound Count - 1 is -1. Every
    ''' key must be a TypeNameHashkey, and its Name and Type become the variable's Name and Type.
    ''' </summary>
    Public Function CreateSubstitutionVariables(ByVal substBindings As Hashtable, ByVal fileBindings As Hashtable) As Generated.SubstitutionsTypeVariable()
        Dim substVars(substBindings.Count - 1) As Generated.SubstitutionsTypeVariable
        Dim i As Integer = 0
        Dim substHashEnum As IDictionaryEnumerator = substBindings.GetEnumerator()
        While substHashEnum.MoveNext()
            Dim substVar As New Generated.SubstitutionsTypeVariable
            Dim hashKey As TypeNameHashkey = CType(substHashEnum.Key, TypeNameHashkey)

            substVar.Name = hashKey.Name
            substVar.Type = hashKey.Type

            ' Rich entries also carry server, database and table. Any other value is converted
            ' with CStr, so it must be a string or convertible to one.
            If TypeOf (substHashEnum.Value) Is SubstitutionVariableInformation Then
                Dim subsInformation As SubstitutionVariableInformation = CType(substHashEnum.Value, SubstitutionVariableInformation)
                substVar.Value = subsInformation.SubstitutionValue
                substVar.Server = subsInformation.ServerName
                substVar.Database = subsInformation.DatabaseName
                substVar.Table = subsInformation.TableName
            Else
                substVar.Value = CStr(substHashEnum.Value)
            End If
            ' fileBindings is keyed by the plain variable name, not by the TypeNameHashkey. A
            ' matching value must be a FileInfo, whose full path is stored in Filevalue.
            If fileBindings.Item(hashKey.Name) IsNot Nothing Then
                substVar.Filevalue = CType(fileBindings.Item(hashKey.Name), FileInfo).FullName
            End If
            substVars(i) = substVar
            i += 1
        End While
        Return substVars
    End Function

    ''' <summary>
    ''' Plain storage; CreateSubstitutionVariables does not assign it, so callers must set it
    ''' themselves.
    ''' </summary>
    Public Property SubstitutionVariables() As Generated.SubstitutionsTypeVariable()
        Get
            Return _substitutionVars
        End Get
        Set(ByVal Value As Generated.SubstitutionsTypeVariable())
            _substitutionVars = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' If an attribute exists, the value is returned, else the default value is returned
    ''' </summary>
    ''' <param name="name">Name of the attribute</param>
    ''' <param name="defaultValue">The default value to return, if the attribute is not present</param>
    ''' <returns>The attribute value or the default value</returns>
    Public Function GetAttribute(ByVal name As String, Optional ByVal defaultValue As String = Nothing) As String
        ' Lookup runs in three steps: a present attribute is returned, then a non-Nothing default,
        ' else an ArgumentException. Passing "" as the default is how the properties below avoid
        ' throwing.
        Dim message As String
        If IsAttributePresent(name) Then
            Dim tmpArrayList As New ArrayList
            Dim retValue As String
            Dim index As Integer
            ' SpecifiedItems holds an ArrayList, so this returns its last index as text instead of
            ' the list. Three items give "2"; an empty list gives "-1".
            If name = ComponentAttributeType.SpecifiedItems Then
                tmpArrayList = CType(attributes(name), ArrayList)
                index = tmpArrayList.Count - 1
                retValue = index.ToString
            Else
                retValue = CType(attributes(name), String)
            End If
            Return retValue
        End If

        If defaultValue IsNot Nothing Then
            Return defaultValue
        End If

        '
        ' Using 'Name' may involve recursion if Name does not exist
        ' (although this should never happen).
        '
        message = "Attribute " & name & " does not exist in compositor " & (CStr(attributes.Item(ComponentAttributeType.Name))) & _
          " in file " & componentDef?.GetCdfPath
        Throw New ArgumentException(message)
    End Function

    ''' <summary>
    ''' Gets the name attribute (which always exists)
    ''' </summary>
    Public ReadOnly Property Name() As String
        Get
            ' No default is passed, so a group whose Name attribute was never set throws here.
            ' ToString fails the same way.
            Return GetAttribute(ComponentAttributeType.Name)
        End Get
    End Property

    ''' <summary>
    ''' Gets the type attribute (which always exists)
    ''' </summary>
    Public ReadOnly Property Type() As String
        Get
            ' The "" default means Type reads as "" instead of throwing when the attribute is
            ' absent.
            Return GetAttribute(ComponentAttributeType.Type, "")
        End Get
    End Property

    ''' <summary>
    ''' Name of the control in which this compositor is present
    ''' </summary>
    Public Property InsideControl() As String
        Get
            Return GetAttribute(ComponentAttributeType.InsideControl, "")
        End Get
        Set(ByVal Value As String)
            ' In VB, Nothing compares equal to "", so assigning Nothing or "" removes the
            ' attribute. The removal ignores a missing entry, so clearing twice is harmless.
            If Value = "" Then
                RemoveAttribute(ComponentAttributeType.InsideControl, True)
            Else
                CreateOrUpdateAttribute(ComponentAttributeType.InsideControl, Value)
            End If
        End Set
    End Property

    Public Property ParentControlName() As String
        Get
            Return GetAttribute(ComponentAttributeType.ParentControlName, "")
        End Get
        Set(ByVal Value As String)
            If Value = "" Then
                RemoveAttribute(ComponentAttributeType.ParentControlName, True)
            Else
                CreateOrUpdateAttribute(ComponentAttributeType.ParentControlName, Value)
            End If
        End Set
    End Property

    Public ReadOnly Property IsChartControl() As Boolean
        Get
            ' True only for an exact, case-sensitive match of the ControlClass attribute; a
            ' missing attribute reads as "" and gives False.
            Return (GetAttribute(ComponentAttributeType.ControlClass, "") = "System.Web.UI.DataVisualization.Charting.Chart")
        End Get
    End Property

    Public Property InsideItemTemplate() As Boolean
        Get
            Return Utils.StringUtils.InvariantEquals(GetAttribute(ComponentAttributeType.InsideItemTemplate, ""), "true", True)
        End Get
        Set(ByVal Value As Boolean)
            ' False is represented by the attribute's absence, not by a stored "False", so the
            ' getter falls back to "" and reads False.
            If Not Value Then
                RemoveAttribute(ComponentAttributeType.InsideItemTemplate, True)
            Else
                ' Boolean.ToString writes "True", which the getter compares against "true" through
                ' InvariantEquals.
                CreateOrUpdateAttribute(ComponentAttributeType.InsideItemTemplate, Value.ToString)
            End If
        End Set
    End Property

    Public ReadOnly Property IsNonUICompositor() As Boolean
        Get
            ' Exact comparison through the Type property, so a missing Type gives "" and False
            ' rather than an exception.
            Return (Me.Type = "DataSource")
        End Get
    End Property

#End Region


    ''' <summary>
    ''' Resolution order is the Field attribute first, then a passthrough named Field matched
    ''' without case, then "InternalUse:Field", else "". Each GetPropertyString call runs only after
    ''' IsPropertyExists succeeds, so it never reads a missing entry.
    ''' </summary>
    Public ReadOnly Property FieldName() As String
        Get
            If IsAttributePresent(ComponentAttributeType.Field) Then
                Return GetAttribute(ComponentAttributeType.Field)
            End If
            If IsPropertyExists(ComponentAttributeType.Field, True) Then
                Return GetPropertyString(ComponentAttributeType.Field, True)
            End If

            If IsPropertyExists("InternalUse:" + ComponentAttributeType.Field, True) Then
                Return GetPropertyString("InternalUse:" + ComponentAttributeType.Field, True)
            End If

            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Same three-step fallback as FieldName, using the literal "Table" and "InternalUse:Table".
    ''' </summary>
    Public ReadOnly Property TableName() As String
        Get
            If IsAttributePresent("Table") Then
                Return GetAttribute("Table")
            End If
            If IsPropertyExists("Table", True) Then
                Return GetPropertyString("Table", True)
            End If

            If IsPropertyExists("InternalUse:Table", True) Then
                Return GetPropertyString("InternalUse:Table", True)
            End If

            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Removes the attribute with the specified name (Throws exception unless exception is disabled)
    ''' </summary>
    ''' <param name="name">Name of the attribute to be removed</param>
    ''' <param name="ignoreException">Indicates whether any exceptions should be thrown</param>
    Public Function RemoveAttribute(ByVal name As String, Optional ByVal ignoreException As Boolean = False) As Boolean
        Dim message As String
        ' Returns True on removal. A missing name either returns False (ignoreException) or throws
        ' with the compositor name and file path.
        If IsAttributePresent(name) Then
            Me.attributes.Remove(name)
        Else
            If ignoreException Then
                Return False
            End If
            message = "Attribute " & name & " does not exist in compositor " & (CStr(attributes.Item(ComponentAttributeType.Name))) & " in file " & componentDef?.GetCdfPath
            Throw New ArgumentException(message)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Returns the list of attributes for this compositor
    ''' </summary>
    Public Function GetAttributes() As IDictionary
        ' Returns the live SortedList, not a copy, so changes made through it, as
        ' CreateOrUpdateFVEnumerations does, alter this group.
        Return attributes
    End Function

    ''' <summary>
    ''' Returns the list of attributes for this compositor as Name/Value pairs.
    ''' </summary>
    Public Function GetAttributeList() As ArrayList
        Dim i As Integer
        Dim nvPair As NameValuePair
        ' Pairs come out in the list's sorted key order. Values go through GetAttribute, so
        ' SpecifiedItems appears as its last index, such as "2", rather than as the list.
        GetAttributeList = New ArrayList(attributes.Count)
        For i = 0 To attributes.Count - 1
            nvPair = New NameValuePair(CType(attributes.GetKey(i), String), GetAttribute(CType(attributes.GetKey(i), String)))
            GetAttributeList.Add(nvPair)
        Next
    End Function

#Region " Compositor Class Maskers "

    ''' <summary>
    ''' Two stages. Any type in the first list returns True. Everything else falls through to the
    ''' second Select, where FieldValue depends on its display style, Aspx is True, and the rest,
    ''' FieldLabel included, are False. The first GetAttribute has no default, so a group without a
    ''' Type attribute throws here.
    ''' </summary>
    Public Function IsSecurable() As Boolean

        Select Case GetAttribute(ComponentAttributeType.Type).ToLowerInvariant()
            Case "Button".ToLowerInvariant()
                Return True
                ' CheckBox deprecated: equates with Html control in Disable view mode
            Case "FieldStatistic".ToLowerInvariant()
                Return True
            Case "Footer".ToLowerInvariant()
                Return True
            Case "Header".ToLowerInvariant()
                Return True
            Case "Html".ToLowerInvariant()
                Return True
            Case "ImageButton".ToLowerInvariant()
                Return True
            Case "Label".ToLowerInvariant()
                Return True
            Case "TextBox".ToLowerInvariant()
                Return True
            Case "LinkButton".ToLowerInvariant()
                Return True
            Case "Literal".ToLowerInvariant()
                Return True
            Case "Menu".ToLowerInvariant()
                Return True
            Case "Page".ToLowerInvariant()
                Return True
            Case "Pagination".ToLowerInvariant()
                Return True
            Case "DatePagination".ToLowerInvariant()
                Return True
            Case "PushButton".ToLowerInvariant()
                Return True
            Case "RangeFilter".ToLowerInvariant()
                Return True
            Case "Record".ToLowerInvariant()
                Return True
            Case "Table".ToLowerInvariant()
                Return True
            Case "TableStatistic".ToLowerInvariant()
                Return True
            Case "FieldFilter".ToLowerInvariant()
                Return True
            Case "UserControl".ToLowerInvariant()
                Return True
            Case "TabContainer".ToLowerInvariant()
                Return True
            Case "UpdatePanel".ToLowerInvariant
                Return True
            Case "TabPanel".ToLowerInvariant()
                Return True
            Case "FieldSort".ToLowerInvariant()
                Return True
            Case "OrderSort".ToLowerInvariant()
                Return True
            Case "Selection".ToLowerInvariant()
                Return True
            Case Else
                ' Any other components can not be disabled without ignoreSecurity
        End Select

        ' By this point the Type attribute exists, so this check and the second Select apply only
        ' to types not listed above.
        If Me.Type = "" Or Me.Type Is Nothing Then
            Return True
        End If

        Select Case Me.Type.ToLowerInvariant()
            Case "FieldLabel".ToLowerInvariant()
                Return False
            Case "FieldValue".ToLowerInvariant()
                ' A FieldValue is securable only when it renders as one of the listed controls.
                ' For example, FieldDisplayStyle "DropDownList" gives True, any other style gives
                ' False, and no style at all gives False.
                If IsAttributePresent(ComponentAttributeType.FieldDisplayStyle) Then
                    Select Case GetAttribute(ComponentAttributeType.FieldDisplayStyle).ToLowerInvariant()
                        Case "Literal".ToLowerInvariant(), _
                         "Label".ToLowerInvariant(), _
                         "ImageButton".ToLowerInvariant(), _
                         "LinkButton".ToLowerInvariant(), _
                         "TextBox".ToLowerInvariant(), _
                         "DropDownList".ToLowerInvariant(), _
                         "ListBox".ToLowerInvariant(), _
                         "RadioButtonList".ToLowerInvariant(), _
                         "CheckBox".ToLowerInvariant(), _
                         "FileUpload".ToLowerInvariant(), _
                         "FileDownload".ToLowerInvariant(), _
                         "Image".ToLowerInvariant(), _
                         "QuickSelector".ToLowerInvariant(), _
                         "PushButton".ToLowerInvariant()
                            Return True
                        Case Else
                            Return False
                    End Select
                Else
                    Return False
                End If
            Case "Aspx".ToLowerInvariant()
                Return True
            Case Else
                Return False
        End Select

    End Function

    ''' <summary>
    ''' Lists explicit producers and non-producers. Any type not named, such as "Search" or "Image",
    ''' counts as a producer. FieldLabel returns False because it already appears in the second
    ''' list. A missing Type attribute throws in GetAttribute.
    ''' </summary>
    Public Function IsEventProducer() As Boolean

        Select Case GetAttribute(ComponentAttributeType.Type).ToLowerInvariant()
            Case "ImageButton".ToLowerInvariant(), _
                    "LinkButton".ToLowerInvariant(), _
                    "PushButton".ToLowerInvariant(), _
                    "Table".ToLowerInvariant(), _
                    "TableStatistic".ToLowerInvariant()
                Return True
            Case "Button".ToLowerInvariant(), _
                    "Footer".ToLowerInvariant(), _
                    "Header".ToLowerInvariant(), _
                    "Html".ToLowerInvariant(), _
                    "Label".ToLowerInvariant(), _
                    "FieldLabel".ToLowerInvariant(), _
                    "Literal".ToLowerInvariant(), _
                    "Menu".ToLowerInvariant(), _
                    "Page".ToLowerInvariant(), _
                    "DatePagination".ToLowerInvariant(), _
                    "Pagination".ToLowerInvariant(), _
                    "RangeFilter".ToLowerInvariant(), _
                    "Record".ToLowerInvariant(), _
                    "Text".ToLowerInvariant(), _
                    "UserControl".ToLowerInvariant()
                Return False
            Case "", Nothing
                Return False
            Case "FieldLabel".ToLowerInvariant()
                Return True
            Case "FieldValue".ToLowerInvariant()
                ' FieldValue types can have an event producer only if the DisplayStyle is a 
                ' control (other than TextBox)
                If IsAttributePresent(ComponentAttributeType.FieldDisplayStyle) Then
                    ' Only button-like styles make a FieldValue a producer. "LinkButton" gives
                    ' True, while "TextBox" or a missing style gives False.
                    Dim DisplayStyle As String = GetAttribute(ComponentAttributeType.FieldDisplayStyle).ToLowerInvariant()
                    If DisplayStyle = "ImageButton".ToLowerInvariant() OrElse _
                       DisplayStyle = "LinkButton".ToLowerInvariant() OrElse _
                       DisplayStyle = "PushButton".ToLowerInvariant() Then
                        Return True
                    Else
                        Return False
                    End If
                Else
                    Return False
                End If
            Case Else
                Return True
        End Select

    End Function

    ''' <summary>
    ''' Scans the attribute table for the SpecifiedItems key and returns the stored ArrayList
    ''' itself, not a copy. Without that key the result is Nothing.
    ''' </summary>
    Public Function GetFVEnumerations() As ArrayList
        Dim attrHash As IDictionary = GetAttributes()
        Dim FV_ENUMS As String = ComponentAttributeType.SpecifiedItems
        Dim attrKey As String


        GetFVEnumerations = Nothing
        For Each entry As DictionaryEntry In attrHash
            attrKey = CType(entry.Key, String)
            If attrKey.Equals(FV_ENUMS) Then
                GetFVEnumerations = CType(entry.Value, ArrayList)
                Exit For
            End If
        Next

        Return GetFVEnumerations
    End Function

    ''' <summary>
    ''' Each element of the list is read as a DictionaryEntry and its Key is appended with ", ". The
    ''' final trim drops the trailing separator, so keys "A" and "B" give "A, B", and a missing list
    ''' gives "".
    ''' </summary>
    Public Function GetFVEnumerationsInString() As String
        Dim FVEnumLists As ArrayList = GetFVEnumerations()
        Dim EnumsInStr As String = ""
        If FVEnumLists IsNot Nothing Then
            For Each entry As DictionaryEntry In FVEnumLists
                EnumsInStr += entry.Key.ToString() & ", "
            Next
        End If

        Return EnumsInStr.Trim(","c, " "c)
    End Function

    ''' <summary>
    ''' Stores the caller's list by reference through the live attribute table, so later edits to
    ''' that ArrayList show through GetFVEnumerations. Clone passes a fresh copy for that reason.
    ''' </summary>
    Public Function CreateOrUpdateFVEnumerations(ByVal enumerations As ArrayList) As Boolean
        Dim FV_ENUMS As String = ComponentAttributeType.SpecifiedItems
        Dim attrHash As IDictionary = GetAttributes()

        If attrHash.Contains(FV_ENUMS) Then
            attrHash(FV_ENUMS) = enumerations
        Else
            attrHash.Add(FV_ENUMS, enumerations)
        End If

        Return True

    End Function

    ''' <summary>
    ''' Page, Record, Table and TableStatistic consume events, and the second list does not. Any
    ''' type not named, FieldLabel included, returns True. A missing Type attribute throws before
    ''' the Select runs.
    ''' </summary>
    Public Function IsEventConsumer() As Boolean

        Select Case GetAttribute(ComponentAttributeType.Type).ToLowerInvariant()
            Case "Page".ToLowerInvariant(), _
                    "Record".ToLowerInvariant(), _
                    "Table".ToLowerInvariant(), _
                    "TableStatistic".ToLowerInvariant()
                Return True
            Case "Button".ToLowerInvariant(), _
                    "Footer".ToLowerInvariant(), _
                    "Header".ToLowerInvariant(), _
                    "Html".ToLowerInvariant(), _
                    "FieldValue".ToLowerInvariant(), _
                    "ImageButton".ToLowerInvariant(), _
                    "Label".ToLowerInvariant(), _
                    "LinkButton".ToLowerInvariant(), _
                    "Literal".ToLowerInvariant(), _
                   "Menu".ToLowerInvariant(), _
                   "Pagination".ToLowerInvariant(), _
                   "DatePagination".ToLowerInvariant(), _
                    "PushButton".ToLowerInvariant(), _
                    "RangeFilter".ToLowerInvariant(), _
                    "Text".ToLowerInvariant(), _
                    "UserControl".ToLowerInvariant()
                Return False
            Case "", Nothing
                Return True
            Case Else
                'FieldLabel types can have an event consumer only if Name="FieldTitle"
                'condition could not be determined without tracing the attributes from original
                'database field.
                Return True
        End Select

    End Function

#End Region

#Region " Record Info maskers"

    ''' <summary>
    ''' Record-info attributes follow the passthrough rule exactly, so Text, Page or an empty Type
    ''' disallow both.
    ''' </summary>
    Public Function IsRecordInfoAttributeAllow() As Boolean
        Return IsPassthroughAttributesAllowed()
    End Function

    Public Function GetRecordInfoAttribute(ByVal name As String) As String
        Return GetRecordInfoAttribute(name, False)
    End Function

    ''' <summary>
    ''' The name must exist, exactly or by case-insensitive match when ignoreCase is set. Otherwise
    ''' GetRecordInfoProperty returns Nothing and reading Value raises a NullReferenceException.
    ''' </summary>
    Public Function GetRecordInfoAttribute(ByVal name As String, ByVal ignoreCase As Boolean) As String
        Dim value As RecordInfoValue = Me.GetRecordInfoProperty(name, ignoreCase)
        Return value.Value
    End Function

#End Region

#Region " Passthrough attributes maskers "

    ''' <summary>
    ''' Text and Page are refused by type. Every other non-empty type allows passthrough attributes.
    ''' A missing Type attribute throws in GetAttribute before either check.
    ''' </summary>
    Public Function IsPassthroughAttributesAllowed() As Boolean
        Select Case GetAttribute(ComponentAttributeType.Type).ToLowerInvariant()
            Case "Text".ToLowerInvariant(), _
                    "Page".ToLowerInvariant()
                Return False
            Case Else
                If Me.Type = Nothing OrElse Me.Type = "" Then
                    Return False
                End If
                Return True
        End Select
    End Function

    Public Sub CreateOrUpdatePassthroughAttribute(ByVal name As String, ByVal value As String)
        ' A Nothing type resolves to the String overload, so a new entry gets type "" and an
        ' existing entry keeps its current type.
        CreateOrUpdatePassthroughAttribute(name, value, Nothing)
    End Sub

    Public Sub CreateOrUpdatePassthroughAttribute(ByVal name As String, ByVal value As String, ByVal type As String)
        Me.AddOrModifyProperty(name, value, type, False)
    End Sub

    ''' <summary>
    ''' Returns the stored PassthroughValue object itself, or Nothing when no key matches.
    ''' </summary>
    Public Function GetRawPassthroughAttributeValueWithType(ByVal name As String, ByVal ignoreCase As Boolean) As PassthroughValue
        Return GetProperty(name, ignoreCase)
    End Function

#End Region

#Region " RecordInfoList management members "

    ''' <summary>
    ''' Check whether a RecordInfo property exists.
    ''' </summary>
    ''' <param name="name">Name of the property</param>
    ''' <param name="ignoreCase">Indicates whether the name is compared without case</param>
    ''' <returns>True if the property exists</returns>
    Public Function IsRecordInfoPropertyExists(ByVal name As String, ByVal ignoreCase As Boolean) As Boolean
        ' An exact key hit is tried first. With ignoreCase, the keys are then scanned with a
        ' culture-aware, case-insensitive String.Compare, so "field" finds "Field".
        If ignoreCase = False Then
            Return _RecordInfoList.ContainsKey(name)
        Else
            If _RecordInfoList.ContainsKey(name) Then
                Return True
            End If

            Dim PropertyName As String
            For Each PropertyName In GetRecordInfoPropertyNames()
                If (String.Compare(PropertyName, name, ignoreCase) = 0) Then
                    Return True
                End If
            Next

            Return False
        End If
    End Function

    Public Function GetRecordInfoProperty(ByVal name As String, ByVal ignoreCase As Boolean) As RecordInfoValue
        ' SortedList's indexer returns Nothing for a missing key, which is why the result is
        ' checked rather than caught.
        If ignoreCase = False Then
            Dim propertyValue As RecordInfoValue = CType(_RecordInfoList(name), RecordInfoValue)
            If IsNothing(propertyValue) = False Then
                Return propertyValue
            End If
        Else
            Dim propertyValue As RecordInfoValue = GetRecordInfoProperty(name, False)
            If IsNothing(propertyValue) = False Then
                Return propertyValue
            End If

            Dim PropertyName As String
            ' Returns the first case-insensitive match in the list's sort order, so only one of
            ' several keys differing by case is ever reached.
            For Each PropertyName In GetRecordInfoPropertyNames()
                If (String.Compare(PropertyName, name, ignoreCase) = 0) Then
                    propertyValue = GetRecordInfoProperty(PropertyName, False)
                    Return propertyValue
                End If
            Next
        End If

        Return Nothing
    End Function

    Public Sub RemoveRecordInfoProperty(ByVal name As String, Optional ByVal ignoreCase As Boolean = False)
        If ignoreCase = False Then
            _RecordInfoList.Remove(name)
        Else
            Dim PropertyName As String
            For Each PropertyName In GetRecordInfoPropertyNames()
                ' Only the first matching key is removed. Exit For also stops the loop before the
                ' enumerator over the just-changed key collection is advanced, which would throw.
                If PropertyName.Equals(name, System.StringComparison.InvariantCultureIgnoreCase) Then
                    _RecordInfoList.Remove(PropertyName)
                    Exit For
                End If
            Next
        End If
    End Sub

    Public Sub ClearRecordInfoProperties()
        _RecordInfoList.Clear()
    End Sub

    ''' <summary>
    ''' Matches the name exactly and changes the stored RecordInfoValue in place, so anyone holding
    ''' that object sees the new value. An unknown name returns False without adding anything.
    ''' </summary>
    Public Function ModifyRecordInfoProperty(ByVal name As String, ByVal value As String) As Boolean
        Dim propertyValue As RecordInfoValue = GetRecordInfoProperty(name, False)
        If IsNothing(propertyValue) Then
            Return False
        End If

        propertyValue.Value = value
        Return True
    End Function

    Public Sub SetRecordInfoProperty(ByVal name As String, ByVal value As String)
        Dim propertyValue As RecordInfoValue = New RecordInfoValue(value)
        ' SortedList.Add throws ArgumentException when the exact key already exists;
        ' AddOrModifyRecordInfoProperty checks first to avoid that.
        _RecordInfoList.Add(name, propertyValue)
    End Sub

    Public Sub AddOrModifyRecordInfoProperty(ByVal name As String, ByVal value As String)
        ' The existence check is exact, so a key differing only by case is added as a separate
        ' entry.
        If IsRecordInfoPropertyExists(name, False) Then
            ModifyRecordInfoProperty(name, value)
        Else
            SetRecordInfoProperty(name, value)
        End If
    End Sub

    ''' <summary>
    ''' Returns the live list, not a copy; changes through it bypass the add/modify helpers.
    ''' </summary>
    Public Function GetSortedRecordInfoProperties() As SortedList
        Return Me._RecordInfoList
    End Function

    Public Function GetRecordInfoPropertyNames() As ICollection
        Return _RecordInfoList.Keys
    End Function

#End Region

#Region " PassthroughList management members "

    ''' <summary>
    ''' Mirrors IsRecordInfoPropertyExists for the passthrough table: an exact hit first, then a
    ''' culture-aware case-insensitive scan when ignoreCase is set.
    ''' </summary>
    Public Function IsPropertyExists(ByVal name As String, Optional ByVal ignoreCase As Boolean = False) As Boolean
        If ignoreCase = False Then
            Return _PassthroughList.ContainsKey(name)
        Else
            If _PassthroughList.ContainsKey(name) Then
                Return True
            End If

            Dim PropertyName As String
            For Each PropertyName In GetPropertyNames()
                If (String.Compare(PropertyName, name, ignoreCase) = 0) Then
                    Return True
                End If
            Next

            Return False
        End If
    End Function

    Public Function GetPropertyString(ByVal name As String, Optional ByVal ignoreCase As Boolean = False, Optional ByVal defaultValue As String = Nothing) As String
        ' Without a default, a missing name makes GetProperty return Nothing and ToString throws,
        ' so this form needs the property to exist. With a default, existence is checked first.
        If defaultValue Is Nothing Then
            Return GetProperty(name, ignoreCase).ToString()
        Else
            If Me.IsPropertyExists(name, ignoreCase) Then
                Return GetProperty(name, ignoreCase).ToString()
            Else
                Return defaultValue
            End If
        End If

    End Function


    Public Function GetProperty(ByVal name As String, Optional ByVal ignoreCase As Boolean = False) As PassthroughValue
        ' An exact lookup through the SortedList indexer, which yields Nothing rather than
        ' throwing for an unknown key.
        If ignoreCase = False Then
            Dim propertyValue As PassthroughValue = CType(_PassthroughList(name), PassthroughValue)
            If Not IsNothing(propertyValue) Then
                Return propertyValue
            End If
        Else
            Dim propertyValue As PassthroughValue = Me.GetProperty(name, False)
            If Not IsNothing(propertyValue) Then
                Return propertyValue
            End If

            Dim PropertyName As String
            ' Falls back to the first key in sort order that matches without case, returning that
            ' stored object.
            For Each PropertyName In GetPropertyNames()
                If (String.Compare(PropertyName, name, ignoreCase) = 0) Then
                    propertyValue = GetProperty(PropertyName, False)
                    Return propertyValue
                End If
            Next
        End If
        Return Nothing
    End Function

    Public Sub RemoveProperty(ByVal name As String, Optional ByVal ignoreCase As Boolean = False)
        If ignoreCase = False Then
            _PassthroughList.Remove(name)
        Else
            Dim PropertyName As String
            ' Removes at most one entry, the first case-insensitive match. Exit For leaves the
            ' loop before the key enumerator sees the change.
            For Each PropertyName In GetPropertyNames()
                If PropertyName.Equals(name, System.StringComparison.InvariantCultureIgnoreCase) Then
                    _PassthroughList.Remove(PropertyName)
                    Exit For
                End If
            Next
        End If
    End Sub

    Public Sub ClearProperties()
        _PassthroughList.Clear()
    End Sub

    ''' <summary>
    ''' Updates the found PassthroughValue in place. A Nothing type keeps the current type, so
    ''' callers that pass only a value never erase it. An unknown name returns False and adds
    ''' nothing.
    ''' </summary>
    Public Function ModifyProperty(ByVal name As String, ByVal value As String, ByVal type As String, Optional ByVal ignoreCase As Boolean = False) As Boolean
        Dim propertyValue As PassthroughValue = Me.GetProperty(name, ignoreCase)

        If IsNothing(propertyValue) Then
            Return False
        End If

        propertyValue.Value = value
        If IsNothing(type) = False Then
            propertyValue.Type = type
        End If

        Return True
    End Function

    Public Sub SetProperty(ByVal name As String, ByVal value As String, ByVal type As String)
        ' Nothing is turned into "", so every stored entry has a non-Nothing Type string. Add
        ' throws on an exact duplicate key.
        If IsNothing(type) Then
            type = ""
        End If

        Dim propertyValue As PassthroughValue = New PassthroughValue(value, type)
        _PassthroughList.Add(name, propertyValue)
    End Sub

    Public Sub AddOrModifyProperty(ByVal name As String, ByVal value As String, Optional ByVal ignoreCase As Boolean = False)
        ' With ignoreCase, a differently cased existing key is updated under its original spelling
        ' instead of adding a second entry.
        If Me.IsPropertyExists(name, ignoreCase) Then
            Me.ModifyProperty(name, value, Nothing, ignoreCase)
        Else
            SetProperty(name, value, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' With removeIfEmpty and an empty value, an existing entry matched without case is deleted. If
    ''' no entry exists, the call falls through and adds one with an empty value. The enum type is
    ''' stored as its member name.
    ''' </summary>
    Public Sub AddOrModifyProperty(ByVal name As String, ByVal value As String, ByVal type As Generated.PassThroughValueType, Optional ByVal removeIfEmpty As Boolean = False)
        If removeIfEmpty AndAlso value = "" AndAlso Me.IsPropertyExists(name, True) Then
            Me.RemoveProperty(name, True)
        Else
            AddOrModifyProperty(name, value, [Enum].GetName(GetType(Generated.PassThroughValueType), type), False)
        End If
    End Sub

    ''' <summary>
    ''' Existing entries get the new value and, when type is not Nothing, the new type. New entries
    ''' go through SetProperty.
    ''' </summary>
    Public Sub AddOrModifyProperty(ByVal name As String, ByVal value As String, ByVal type As String, Optional ByVal ignoreCase As Boolean = False)
        If Me.IsPropertyExists(name, ignoreCase) Then
            Me.ModifyProperty(name, value, type, ignoreCase)
        Else
            SetProperty(name, value, type)
        End If
    End Sub

    ''' <summary>
    ''' Returns the live table, the same object as PassthroughList, so edits through it change this
    ''' group directly.
    ''' </summary>
    Public Function GetSortedProperties() As SortedList
        Return Me._PassthroughList
    End Function

    Public Function GetPropertyNames() As ICollection
        ' The key collection is live; removing entries while iterating it throws, which is why the
        ' remove helpers exit after one match.
        Return Me._PassthroughList.Keys
    End Function

#End Region

#Region " Generator Helper functions "

    Public Function HasQueryDefinition() As Boolean

        Return Me.QueryDefinition IsNot Nothing

    End Function

    Public Function GetQueryDefinition() As QueryDefinition

        Return Me.QueryDefinition

    End Function

    Public Function HasQuerys() As Boolean
        ' A list that was never created and an empty list both count as no queries.
        If Me.querys Is Nothing OrElse Me.querys.Count <= 0 Then
            Return False
        End If
        Return True
    End Function

    Public Function GetQuerys() As ArrayList
        Return Me.querys
    End Function

    ''' <summary>
    ''' Returns the right-hand Prefix of the first query, which AddQuery fills with the control
    ''' name. Any missing level gives "", and a cast failure on a malformed entry is caught and also
    ''' gives "".
    ''' </summary>
    Public Function GetQueryControlName() As String
        Try
            Dim _querys As ArrayList = Me.GetQuerys
            If Not IsNothing(_querys) AndAlso _querys.Count > 0 Then
                Dim query As Hashtable = CType(_querys(0), Hashtable)
                If query.Contains("RightQueryContent") Then
                    Dim rightQueryContent As Hashtable = CType(query("RightQueryContent"), Hashtable)
                    If rightQueryContent.Contains("Prefix") Then
                        Return rightQueryContent("Prefix").ToString
                    End If
                End If
            End If
        Catch ex As Exception
            Return ""
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Same lookup as GetQueryControlName, with the same "" result for missing or malformed data.
    ''' </summary>
    Private Function GetQueryRightControlName() As String
        Try
            Dim _querys As ArrayList = Me.GetQuerys
            If Not IsNothing(_querys) AndAlso _querys.Count > 0 Then
                Dim query As Hashtable = CType(_querys(0), Hashtable)
                If query.Contains("RightQueryContent") Then
                    Dim rightQueryContent As Hashtable = CType(query("RightQueryContent"), Hashtable)
                    If rightQueryContent.Contains("Prefix") Then
                        Return rightQueryContent("Prefix").ToString
                    End If
                End If
            End If
        Catch ex As Exception
            Return ""
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' This method will only be called by filter-related compositors.
    ''' </summary>
    Private Function GetQueryForeignKey() As String
        ' Reads ForeignKeyName from the first query only; a missing list, key or bad entry returns
        ' "".
        Try
            Dim _querys As ArrayList = Me.GetQuerys
            If Not IsNothing(_querys) AndAlso _querys.Count > 0 Then
                Dim query As Hashtable = CType(_querys(0), Hashtable)
                If query.Contains("ForeignKeyName") Then
                    Return query("ForeignKeyName").ToString
                End If
            End If
        Catch ex As Exception
            Return ""
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' For each query that has a right side, joins whose TableToJoin equals that query's left
    ''' Prefix are dropped. With joins on tables A, B and C and a left prefix of B, Joins becomes A
    ''' and C. Joins is rebuilt even when it was Nothing, leaving an empty array. All queries are
    ''' then cleared.
    ''' </summary>
    Public Sub RemoveQuerys()
        If Not IsNothing(Me.querys) Then
            'Remove matched Joins in querys.
            For Each _query As Hashtable In Me.querys
                If _query.ContainsKey("RightQueryContent") Then
                    Dim _leftQuery As Hashtable = CType(_query("LeftQueryContent"), Hashtable)
                    Dim _leftTable As String = _leftQuery("Prefix").ToString
                    Dim _joins As New List(Of Generated.JoinsListType)
                    If Not IsNothing(Me.Joins) Then
                        For Each _join As Generated.JoinsListType In Me.Joins
                            If _join.TableToJoin <> _leftTable Then _joins.Add(_join)
                        Next
                    End If
                    Me.Joins = _joins.ToArray
                End If
            Next
            'Remove matched querys information.
            Me.querys.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Each call appends one query. The left side is a "TableField" with prefix and suffix, and the
    ''' right side a "Control" with prefix and suffix. For example, AddQuery("FK1", "Orders",
    ''' "CustId", "ddlCustomer", "Value") gives a left Prefix of "Orders" and a right Prefix of
    ''' "ddlCustomer". The list is created on first use.
    ''' </summary>
    Public Sub AddQuery(ByVal fk As String, ByVal leftPrefix As String, ByVal leftSuffix As String, ByVal rightPrefix As String, ByVal rightSuffix As String)
        Dim query As New Hashtable
        query.Add("ForeignKeyName", fk)
        Dim leftQueryContent As New Hashtable
        leftQueryContent.Add("Type", "TableField")
        leftQueryContent.Add("Prefix", leftPrefix)
        leftQueryContent.Add("Suffix", leftSuffix)
        query.Add("LeftQueryContent", leftQueryContent)
        Dim rightQueryContent As New Hashtable
        rightQueryContent.Add("Type", "Control")
        rightQueryContent.Add("Prefix", rightPrefix)
        rightQueryContent.Add("Suffix", rightSuffix)
        query.Add("RightQueryContent", rightQueryContent)
        If IsNothing(Me.querys) Then Me.querys = New ArrayList
        Me.querys.Add(query)
    End Sub

    ''' <summary>
    ''' Renames only right-hand sides of Type "Control" whose Prefix equals oldname exactly, with
    ''' case and culture-invariant comparison. Left-side table prefixes are never changed.
    ''' </summary>
    Public Sub RenameDriverInQuery(ByVal oldname As String, ByVal newname As String)
        Dim _rightQueryContent As Hashtable

        If querys IsNot Nothing Then
            For Each _query As Hashtable In querys

                If _query.ContainsKey("RightQueryContent") Then
                    _rightQueryContent = CType(_query("RightQueryContent"), Hashtable)
                    If _rightQueryContent.ContainsKey("Type") AndAlso _rightQueryContent("Type").ToString.Equals("Control", StringComparison.InvariantCulture) Then
                        If _rightQueryContent.ContainsKey("Prefix") Then
                            If _rightQueryContent("Prefix").ToString.Equals(oldname, StringComparison.InvariantCulture) Then
                                _rightQueryContent("Prefix") = newname
                            End If
                        End If
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Reads the first query only and expects its ForeignKeyName to be a non-Nothing value, as
    ''' AddQuery stores it; ToString on a Nothing entry throws.
    ''' </summary>
    Public Function GetQueryFK() As String
        If querys Is Nothing OrElse querys.Count = 0 Then Return ""
        Dim _query As Hashtable = CType(querys(0), Hashtable)

        Return _query("ForeignKeyName").ToString
    End Function

    ''' <summary>
    ''' Returns the first query's left Prefix, the table name AddQuery stored, or "" when there are
    ''' no queries.
    ''' </summary>
    Public Function GetQueryLeftPrefix() As String
        If querys Is Nothing OrElse querys.Count = 0 Then Return ""
        Dim _query As Hashtable = CType(querys(0), Hashtable)
        Dim _leftQueryContent As Hashtable = CType(_query("LeftQueryContent"), Hashtable)

        Return _leftQueryContent("Prefix").ToString
    End Function

    ''' <summary>
    ''' Collects one left Suffix per query, in list order, so two queries give a two-element array.
    ''' ToArray with GetType(String) throws if any suffix is not a string. No queries gives an empty
    ''' array.
    ''' </summary>
    Public Function GetQueryLeftSuffix() As String()
        Dim _suffixes As New ArrayList
        If Not querys Is Nothing AndAlso querys.Count <> 0 Then
            For Each _query As Hashtable In querys
                Dim _leftQueryContent As Hashtable = CType(_query("LeftQueryContent"), Hashtable)
                _suffixes.Add(_leftQueryContent("Suffix"))
            Next
        End If
        Return CType(_suffixes.ToArray(GetType(String)), String())
    End Function

    ''' <summary>
    ''' Every query's left Suffix is set to the same newname, not just the one that matched an old
    ''' name.
    ''' </summary>
    Public Sub UpdateQueryLeftSuffix(ByVal newname As String)
        If Not querys Is Nothing AndAlso querys.Count <> 0 Then
            For Each _query As Hashtable In querys
                Dim _leftQueryContent As Hashtable = CType(_query("LeftQueryContent"), Hashtable)
                If _leftQueryContent.ContainsKey("Suffix") Then
                    _leftQueryContent("Suffix") = newname
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' As with the left side, every right Suffix becomes newname. Each query must have a
    ''' RightQueryContent table, as AddQuery always provides.
    ''' </summary>
    Public Sub UpdateQueryRightSuffix(ByVal newname As String)
        If Not querys Is Nothing AndAlso querys.Count <> 0 Then
            For Each _query As Hashtable In querys
                Dim _rightQueryContent As Hashtable = CType(_query("RightQueryContent"), Hashtable)
                If _rightQueryContent.ContainsKey("Suffix") Then
                    _rightQueryContent("Suffix") = newname
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' joinType selects which side of each join is compared, and any value other than left or right
    ''' changes nothing. Fields equal to oldName through InvariantEquals become newName in place in
    ''' the shared join objects. For example, ("CustId", "CustomerId", "left") renames every left
    ''' join field CustId.
    ''' </summary>
    Public Sub UpdateJoinField(ByVal oldName As String, ByVal newName As String, ByVal joinType As String)
        If Me.Joins Is Nothing OrElse Me.Joins.Count() = 0 Then
            Return
        End If

        If Utils.StringUtils.InvariantEquals(joinType, "left", True) Then
            For Each join As Generated.JoinsListType In Me.Joins
                For Each jt As Generated.JoinType In join.Join
                    If Utils.StringUtils.InvariantEquals(oldName, jt.LeftJoinContent.Field, True) Then
                        jt.LeftJoinContent.Field = newName
                    End If
                Next
            Next
        ElseIf Utils.StringUtils.InvariantEquals(joinType, "right", True) Then
            For Each join As Generated.JoinsListType In Me.Joins
                For Each jt As Generated.JoinType In join.Join
                    If Utils.StringUtils.InvariantEquals(oldName, jt.RightJoinContent.Field, True) Then
                        jt.RightJoinContent.Field = newName
                    End If
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Applies the same left or right rename to the joins nested in each control-to-filter entry.
    ''' Entries without a JoinList are skipped, and an unrecognised joinType leaves all fields
    ''' alone.
    ''' </summary>
    Public Sub UpdateControlToFilterJoinsField(ByVal oldName As String, ByVal newName As String, ByVal joinType As String)
        If Me.ControlsToFilter Is Nothing Then
            Return
        End If

        If Me.ControlsToFilter.Count() = 0 Then
            Return
        End If

        For Each ctf As Generated.ControlToFilterType In Me.ControlsToFilter
            If ctf.JoinList IsNot Nothing Then
                For Each Join As Generated.JoinsListType In ctf.JoinList
                    For Each jt As Generated.JoinType In Join.Join
                        If Utils.StringUtils.InvariantEquals(joinType, "left", True) Then
                            If Utils.StringUtils.InvariantEquals(oldName, jt.LeftJoinContent.Field, True) Then
                                jt.LeftJoinContent.Field = newName
                            End If
                        ElseIf Utils.StringUtils.InvariantEquals(joinType, "right", True) Then
                            If Utils.StringUtils.InvariantEquals(oldName, jt.RightJoinContent.Field, True) Then
                                jt.RightJoinContent.Field = newName
                            End If
                        End If
                    Next
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Renames in place every select whose Field matches oldName through InvariantEquals; a Nothing
    ''' or empty Selects array is left untouched.
    ''' </summary>
    Public Sub UpdateSelectField(ByVal oldName As String, ByVal newName As String)
        If Me.Selects Is Nothing Then
            Return
        End If

        If Me.Selects.Count() = 0 Then
            Return
        End If

        For Each se As Generated.SelectType In Me.Selects
            If Utils.StringUtils.InvariantEquals(se.Field, oldName, True) Then
                se.Field = newName
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the public eventBindings list itself, so additions through the result change this
    ''' group.
    ''' </summary>
    Public Function GetAllEventBindings() As IList
        Return Me.eventBindings
    End Function

#End Region

#Region " Properties "

    Public Property MarriageApplyTo() As String()
        Get
            Return _marriageApplyTo
        End Get
        Set(ByVal Value As String())
            _marriageApplyTo = Value
        End Set
    End Property

    Public Property Selects() As Generated.SelectType()
        Get
            Return Me._selects
        End Get
        Set(ByVal Value As Generated.SelectType())
            Me._selects = Value
        End Set
    End Property

    Public Property QueryDefinition() As QueryDefinition
        Get
            Return Me._queryDefinition
        End Get
        Set(ByVal Value As QueryDefinition)
            Me._queryDefinition = Value
        End Set
    End Property


    Public Property Joins() As Generated.JoinsListType()
        Get
            Return Me._joins
        End Get
        Set(ByVal Value As Generated.JoinsListType())
            Me._joins = Value
        End Set
    End Property

    Public Property Cluster() As Generated.ClusterType
        Get
            Return Me._cluster
        End Get
        Set(ByVal Value As Generated.ClusterType)
            Me._cluster = Value
        End Set
    End Property

    Public Property OrderBys() As Generated.OrderByType()
        Get
            Return Me._orderBys
        End Get
        Set(ByVal Value As Generated.OrderByType())
            Me._orderBys = Value
        End Set
    End Property

    Public Property ControlsToFilter() As Generated.ControlToFilterType()
        Get
            Return Me._controlsToFilter
        End Get
        Set(ByVal Value As Generated.ControlToFilterType())
            Me._controlsToFilter = Value
        End Set
    End Property

    ''' <summary>
    ''' Replacing the list swaps the store used by every passthrough helper and by Clone; the old
    ''' list is no longer consulted.
    ''' </summary>
    Public Property PassthroughList() As SortedList
        Get
            Return _PassthroughList
        End Get
        Set(ByVal Value As SortedList)
            _PassthroughList = Value
        End Set
    End Property

#End Region

#Region "Accessors"

    ''' <summary>
    ''' In this class the owner is read only to put its CDF path into error messages; setting
    ''' Nothing just drops that path from them.
    ''' </summary>
    Public Sub setParent(ByVal compDef As ComponentDefinition)
        componentDef = compDef
    End Sub

    Public Function getParent() As ComponentDefinition
        getParent = componentDef
    End Function

#End Region

#Region "Standard Object Overrides"
    Public Overrides Function ToString() As String
        ' Uses the Name property, so a group with no Name attribute throws here instead of
        ' returning text.
        Return Name
    End Function
#End Region

End Class
