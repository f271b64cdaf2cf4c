' Keeps a component definition in two forms and moves data between them: a generated
' XML-serializable object, and editable attribute groups, one for the page itself and one for each
' named compositor. Loading deserializes the XML into the generated object and then copies it into
' the groups with initializeFromXmlDef. Saving goes the other way: RenewSelfXml and
' getXmlComposedOf rebuild the generated object from the groups before the serializer runs.
' Between those two steps, the query and mutator methods read and change only the groups. The page
' and layout definition texts and the version string live only on the generated object.
Imports System.Text
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Xml.Schema

Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf.Generated

Public Class ComponentDefinition

    ''' <summary>
    ''' Serializable form of the definition. Loading replaces it, and ToStrXml rebuilds its Self and
    ''' ComposedOf from the attribute groups, so between loads and saves it can lag behind the
    ''' groups.
    ''' </summary>
    Private xmlComponentDefinition As Generated.ComponentDefinition
    ''' <summary>
    ''' Attributes of the page itself. initializeFromXmlDef replaces the whole group, and
    ''' RenewSelfXml turns it back into the XML Self element.
    ''' </summary>
    Private selfAttributeGroup As ComponentAttributeGroup

    ''' <summary>
    ''' Compositors keyed by name. A SortedList keeps its keys in sorted order, so every loop over
    ''' this dictionary and its Values runs in key order, not insertion order. That order is what
    ''' "first" means in methods such as GetFirstRecordPanel.
    ''' </summary>
    Public subComponentAttributeGroups As IDictionary = New SortedList(0)

    ''' <summary>
    ''' Set only by the path constructor. GetCdfPath falls back to deriving a path from the Layout
    ''' attribute when it is Nothing.
    ''' </summary>
    Private myCdfPath As String
    Private Const noOfRequiredAttributesForImage As Integer = 1

    ''' <summary>
    ''' Shared across instances. validateCdf loads the schema file on its first call and reuses the
    ''' cached schema after that.
    ''' </summary>
    Private Shared _CdfSchema As XmlSchema = Nothing

    ''' <summary>
    ''' Starts an empty definition whose generator and version describe the running designer, so a
    ''' definition built from scratch serializes with the current version.
    ''' </summary>
    Public Sub New()
        selfAttributeGroup = New ComponentAttributeGroup(Me)
        xmlComponentDefinition = New Generated.ComponentDefinition()
        xmlComponentDefinition.Generator = "GalvaVik Designer"
        xmlComponentDefinition.Version = SharedUtils.GetVersionMajorMinorBuild()
    End Sub

    ''' <summary>
    ''' Loads the file text through CacheUtilsCommon.GetFile and parses it with FromStrXml.
    ''' Remembering the path lets GetCdfPath and ToXPathDocument refer back to the file. Malformed
    ''' content surfaces as the InvalidOperationException from readCdf.
    ''' </summary>
    Public Sub New(cdfPath As String)
        myCdfPath = cdfPath
        Dim contents = CacheUtilsCommon.GetFile(cdfPath)
        FromStrXml(contents)
    End Sub

    ''' <summary>
    ''' Takes the caller's self group as is. Its parent is set later, when RenewSelfXml runs during
    ''' serialization.
    ''' </summary>
    Public Sub New(selfAttributes As ComponentAttributeGroup)

        selfAttributeGroup = selfAttributes
        xmlComponentDefinition = New Generated.ComponentDefinition()
        xmlComponentDefinition.Generator = "GalvaVik Designer"
        xmlComponentDefinition.Version = SharedUtils.GetVersionMajorMinorBuild()
    End Sub

    ''' <summary>
    ''' Replaces the self group and pushes it into the XML at once. A group holding an attribute
    ''' name that RenewSelfXml does not know throws here, and by then the new group is already
    ''' assigned.
    ''' </summary>
    Public Sub RenewSelf(selfAttributes As ComponentAttributeGroup)
        selfAttributeGroup = selfAttributes
        Me.RenewSelfXml()
    End Sub

    ''' <summary>
    ''' A cheap check that a file exists, parses as XML and has a ComponentDefinition root. The root
    ''' name is compared case-insensitively. No schema validation is done, and any load failure
    ''' returns False instead of throwing.
    ''' </summary>
    Public Shared Function IsFileOK(fInfo As IO.FileInfo) As Boolean

        If Not fInfo.Exists Then
            Return False
        End If

        Dim contents As String
        Dim xmlDoc As XmlDocument
        Try
            contents = GalvaVik.Designer.CacheUtilsCommon.GetFile(fInfo.FullName)
            xmlDoc = New XmlDocument
            ' With no resolver, external DTDs and entities are not fetched while the candidate
            ' file loads.
            xmlDoc.XmlResolver = Nothing
            xmlDoc.LoadXml(contents)
        Catch ex As Exception
            Return False
        Finally
        End Try

        If (Not xmlDoc Is Nothing) AndAlso (Not xmlDoc.DocumentElement Is Nothing) AndAlso xmlDoc.DocumentElement.Name.Equals("ComponentDefinition", StringComparison.InvariantCultureIgnoreCase) Then
            Return True
        Else
            Return False
        End If
    End Function

#Region "Populate Generated definition with current attributes "
    ''' <summary>
    ''' Copies the self attributes into a fresh SelfType, so values removed from the group since the
    ''' last save do not survive. Only the names in the Select list are accepted. Any other
    ''' attribute name, including one added through CreateOrUpdateSelfAttribute, throws
    ''' ArgumentException, and with it ToStrXml and Clone.
    ''' </summary>
    Private Sub RenewSelfXml()
        selfAttributeGroup.setParent(Me)

        ' Set Self values
        xmlComponentDefinition.Self = New SelfType()
        Dim selfAttributes As IDictionary
        selfAttributes = selfAttributeGroup.GetAttributes()

        ' Set ComponentType to Unspecified so that it is not serialized
        xmlComponentDefinition.Self.Type = ComponentType.Unspecified
        Dim attributeEntry As DictionaryEntry
        ' Each value is written with ToString. Values read back by initializeFromXmlDef arrive as
        ' strings, which is what makes the load/save round trip line up.
        For Each attributeEntry In selfAttributes
            Select Case attributeEntry.Key.ToString()
                Case "Name"
                    xmlComponentDefinition.Self.Name = attributeEntry.Value.ToString()

                Case "Type"
                    xmlComponentDefinition.Self.Type = ComponentDefinitionRoutines.ConvertToComponentType(attributeEntry.Value.ToString())

                Case "SubType"
                    xmlComponentDefinition.Self.SubType = ComponentDefinitionRoutines.ConvertToComponentSubType(attributeEntry.Value.ToString())

                Case "DisplayName"
                    xmlComponentDefinition.Self.DisplayName = attributeEntry.Value.ToString()

                Case "Layout"
                    xmlComponentDefinition.Self.Layout = attributeEntry.Value.ToString()

                Case "Description"
                    xmlComponentDefinition.Self.Description = attributeEntry.Value.ToString()

                Case "GenerateDirectory"
                    xmlComponentDefinition.Self.GenerateDirectory = attributeEntry.Value.ToString()

                Case "DeviceSize"
                    xmlComponentDefinition.Self.DeviceSize = attributeEntry.Value.ToString()

                Case "MenuType"
                    xmlComponentDefinition.Self.MenuType = attributeEntry.Value.ToString()

                Case "MenuOrientation"
                    xmlComponentDefinition.Self.MenuOrientation = attributeEntry.Value.ToString()

                Case "MasterLayout"
                    xmlComponentDefinition.Self.MasterLayout = attributeEntry.Value.ToString()

                Case "TopMasterLayout"
                    xmlComponentDefinition.Self.TopMasterLayout = attributeEntry.Value.ToString()

                Case "NewWindowMasterLayout"
                    xmlComponentDefinition.Self.NewWindowMasterLayout = attributeEntry.Value.ToString()

                Case "PopupMasterLayout"
                    xmlComponentDefinition.Self.PopupMasterLayout = attributeEntry.Value.ToString()

                Case "GenClassInterfaces"
                    xmlComponentDefinition.Self.GenClassInterfaces = (attributeEntry.Value.ToString())

                Case "GenClassConstructorCode"
                    xmlComponentDefinition.Self.GenClassConstructorCode = (attributeEntry.Value.ToString())

                Case "GenClassCustomCode"
                    xmlComponentDefinition.Self.GenClassCustomCode = (attributeEntry.Value.ToString())

                Case "GenClassCustomCodeInSec1"
                    xmlComponentDefinition.Self.GenClassCustomCodeInSec1 = (attributeEntry.Value.ToString())

                ' Boolean.Parse accepts only "True" or "False", ignoring case and surrounding
                ' spaces. initializeFromXmlDef stores ReadOnly through ToString, which produces
                ' exactly those forms; other text throws FormatException.
                Case "ReadOnly"
                    xmlComponentDefinition.Self.ReadOnly = Boolean.Parse(attributeEntry.Value.ToString())

                Case "LoginRequired"
                    xmlComponentDefinition.Self.LoginRequired = (attributeEntry.Value.ToString())

                Case "CheckSum"
                    xmlComponentDefinition.Self.CheckSum = (attributeEntry.Value.ToString())

                Case "MenuFileToHilite"
                    xmlComponentDefinition.Self.MenuFileToHilite = (attributeEntry.Value.ToString())

                Case "MenuHiliteItem"
                    xmlComponentDefinition.Self.MenuHiliteItem = (attributeEntry.Value.ToString())

                Case "PopupCssClass"
                    xmlComponentDefinition.Self.PopupCssClass = (attributeEntry.Value.ToString())

                Case Else
                    Throw New ArgumentException("Attribute " & attributeEntry.Key.ToString() & " on self is not supported")
            End Select
        Next

        ' Event bindings are converted last and kept apart from the attribute dictionary, so they
        ' are not subject to the unsupported-name check above.
        xmlComponentDefinition.Self.EventBindings = ComponentDefinitionRoutines.ConvertToXmlEventBindings(selfAttributeGroup.eventBindings)
    End Sub

    ''' <summary>
    ''' Converts every compositor, in sorted key order, into its XML element for the ComposedOf
    ''' list.
    ''' </summary>
    Private Function getXmlComposedOf() As ContainedComponentType()
        Dim xmlComposedOf As ContainedComponentType()
        ReDim xmlComposedOf(subComponentAttributeGroups.Count)
        Dim ctr As Integer
        ctr = 0
        Dim attrDict As DictionaryEntry
        Dim attrGrp As ComponentAttributeGroup
        For Each attrDict In subComponentAttributeGroups
            attrGrp = attrDict.Value
            xmlComposedOf(ctr) = ComponentDefinitionRoutines.ConvertToXmlCompositor(attrGrp)
            ctr = ctr + 1
        Next
        Return xmlComposedOf
    End Function

    ''' <summary>
    ''' Serializes a caller-chosen set of compositors instead of the stored dictionary. It is used
    ''' by the ToStrXml overload that takes an array.
    ''' </summary>
    Private Function getXmlComposedOf(ByVal comps As ComponentAttributeGroup()) As ContainedComponentType()
        Dim xmlComposedOf As ContainedComponentType()
        ReDim xmlComposedOf(subComponentAttributeGroups.Count)
        Dim ctr As Integer
        ctr = 0
        Dim attrGrp As ComponentAttributeGroup
        For Each attrGrp In comps
            xmlComposedOf(ctr) = ComponentDefinitionRoutines.ConvertToXmlCompositor(attrGrp)
            ctr = ctr + 1
        Next
        Return xmlComposedOf
    End Function
#End Region

#Region "Populate attributes from generated definition "

    ''' <summary>
    ''' Rebuilds the self group from the generated Self element. Fields that are Nothing are
    ''' skipped, so absent XML attributes do not become empty-string attributes. Compositors are
    ''' added to the existing dictionary without clearing it first.
    ''' </summary>
    Private Sub initializeFromXmlDef()
        selfAttributeGroup = New ComponentAttributeGroup(Me)
        If Not xmlComponentDefinition.Self.Name Is Nothing Then selfAttributeGroup.CreateOrUpdateAttribute("Name", xmlComponentDefinition.Self.Name)
        ' Type is always copied, even when unspecified. SubType is copied only for Master pages,
        ' so a SubType on any other type is dropped on load.
        selfAttributeGroup.CreateOrUpdateAttribute("Type", xmlComponentDefinition.Self.Type)
        If (xmlComponentDefinition.Self.Type = ComponentType.Master) Then selfAttributeGroup.CreateOrUpdateAttribute("SubType", xmlComponentDefinition.Self.SubType)
        If Not xmlComponentDefinition.Self.Layout Is Nothing Then selfAttributeGroup.CreateOrUpdateAttribute("Layout", xmlComponentDefinition.Self.Layout.ToString())
        If Not xmlComponentDefinition.Self.GenerateDirectory Is Nothing Then selfAttributeGroup.CreateOrUpdateAttribute("GenerateDirectory", xmlComponentDefinition.Self.GenerateDirectory.ToString())
        If Not xmlComponentDefinition.Self.DeviceSize Is Nothing Then selfAttributeGroup.CreateOrUpdateAttribute("DeviceSize", xmlComponentDefinition.Self.DeviceSize.ToString())
        If Not xmlComponentDefinition.Self.DisplayName Is Nothing Then selfAttributeGroup.CreateOrUpdateAttribute("DisplayName", xmlComponentDefinition.Self.DisplayName.ToString())
        If Not xmlComponentDefinition.Self.Description Is Nothing Then selfAttributeGroup.CreateOrUpdateAttribute("Description", xmlComponentDefinition.Self.Description)
        If Not xmlComponentDefinition.Self.GenClassInterfaces Is Nothing Then selfAttributeGroup.CreateOrUpdateAttribute("GenClassInterfaces", xmlComponentDefinition.Self.GenClassInterfaces.ToString())
        If Not xmlComponentDefinition.Self.GenClassConstructorCode Is Nothing Then selfAttributeGroup.CreateOrUpdateAttribute("GenClassConstructorCode", xmlComponentDefinition.Self.GenClassConstructorCode.ToString())
        If Not xmlComponentDefinition.Self.GenClassCustomCode Is Nothing Then selfAttributeGroup.CreateOrUpdateAttribute("GenClassCustomCode", xmlComponentDefinition.Self.GenClassCustomCode.ToString())
        If Not xmlComponentDefinition.Self.GenClassCustomCodeInSec1 Is Nothing Then selfAttributeGroup.CreateOrUpdateAttribute("GenClassCustomCodeInSec1", xmlComponentDefinition.Self.GenClassCustomCodeInSec1.ToString())
        If Not xmlComponentDefinition.Self.LoginRequired Is Nothing Then selfAttributeGroup.CreateOrUpdateAttribute("LoginRequired", xmlComponentDefinition.Self.LoginRequired.ToString())
        If Not xmlComponentDefinition.Self.CheckSum Is Nothing Then selfAttributeGroup.CreateOrUpdateAttribute("CheckSum", xmlComponentDefinition.Self.CheckSum.ToString())

        If Not xmlComponentDefinition.Self.MasterLayout Is Nothing Then selfAttributeGroup.CreateOrUpdateAttribute("MasterLayout", xmlComponentDefinition.Self.MasterLayout.ToString())
        If Not xmlComponentDefinition.Self.TopMasterLayout Is Nothing Then selfAttributeGroup.CreateOrUpdateAttribute("TopMasterLayout", xmlComponentDefinition.Self.TopMasterLayout.ToString())
        If Not xmlComponentDefinition.Self.PopupMasterLayout Is Nothing Then selfAttributeGroup.CreateOrUpdateAttribute("PopupMasterLayout", xmlComponentDefinition.Self.PopupMasterLayout.ToString())
        If Not xmlComponentDefinition.Self.NewWindowMasterLayout Is Nothing Then selfAttributeGroup.CreateOrUpdateAttribute("NewWindowMasterLayout", xmlComponentDefinition.Self.NewWindowMasterLayout.ToString())

        If Not xmlComponentDefinition.Self.MenuType Is Nothing Then selfAttributeGroup.CreateOrUpdateAttribute("MenuType", xmlComponentDefinition.Self.MenuType.ToString())
        If Not xmlComponentDefinition.Self.MenuFileToHilite Is Nothing Then selfAttributeGroup.CreateOrUpdateAttribute("MenuFileToHilite", xmlComponentDefinition.Self.MenuFileToHilite.ToString())
        If Not xmlComponentDefinition.Self.MenuHiliteItem Is Nothing Then selfAttributeGroup.CreateOrUpdateAttribute("MenuHiliteItem", xmlComponentDefinition.Self.MenuHiliteItem.ToString())
        If Not xmlComponentDefinition.Self.MenuOrientation Is Nothing Then selfAttributeGroup.CreateOrUpdateAttribute("MenuOrientation", xmlComponentDefinition.Self.MenuOrientation.ToString())
        If Not xmlComponentDefinition.Self.PopupCssClass Is Nothing Then selfAttributeGroup.CreateOrUpdateAttribute("PopupCssClass", xmlComponentDefinition.Self.PopupCssClass.ToString())

        ' ReadOnly is a value type on Self, so it is always present and is stored as the text
        ' "True" or "False".
        selfAttributeGroup.CreateOrUpdateAttribute("ReadOnly", xmlComponentDefinition.Self.ReadOnly.ToString())
        ' When the XML has no bindings, the group keeps whatever its constructor gave it.
        If xmlComponentDefinition.Self.EventBindings IsNot Nothing Then selfAttributeGroup.eventBindings = CType(ComponentDefinitionRoutines.ConvertFromXmlEventBindings(xmlComponentDefinition.Self.EventBindings), ArrayList)

        Dim aSubComp As ContainedComponentType
        Dim attrGrp As ComponentAttributeGroup
        ' Each group is keyed by the Name from its XML element. SortedList.Add throws
        ' ArgumentException on a key that is already present, so two compositors with the same
        ' name fail the whole load.
        If Not xmlComponentDefinition.ComposedOf Is Nothing Then
            For Each aSubComp In xmlComponentDefinition.ComposedOf
                attrGrp = ComponentDefinitionRoutines.ConvertFromXmlCompositor(aSubComp)
                attrGrp.setParent(Me)
                subComponentAttributeGroups.Add(aSubComp.Name, attrGrp)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Deep copy by serialization. The clone shares no groups with this instance, but it gets no
    ''' file path, so its GetCdfPath is derived from Layout. Any condition that makes ToStrXml throw
    ''' also makes Clone throw.
    ''' </summary>
    Public Function Clone() As ComponentDefinition
        Dim cloned As ComponentDefinition
        Dim xmlStr As String
        xmlStr = ToStrXml()
        cloned = New ComponentDefinition()
        cloned.FromStrXml(xmlStr)
        Return cloned
    End Function

#End Region

#Region "Manipulators"

#Region "Basic Querying - used both for subsequent manipulations as well as by the client"

    Public Function IsCompositorExisting(compositorName As String) As Boolean
        Return subComponentAttributeGroups.Contains(compositorName)
    End Function

    ''' <summary>
    ''' Returns the compositors whose Type property equals type, or all of them when type is empty,
    ''' in key order. The list capacity is only a starting size.
    ''' </summary>
    Public Function GetCompositors(Optional type As String = "") As ComponentAttributeGroup()
        Dim count As Integer = 0
        If subComponentAttributeGroups.Count > 0 Then
            count = subComponentAttributeGroups.Count - 1
        End If

        Dim list As List(Of ComponentAttributeGroup) = New List(Of ComponentAttributeGroup)(count)

        Dim enumerator As IEnumerator = subComponentAttributeGroups.Keys.GetEnumerator()
        While (enumerator.MoveNext())
            Dim currentCompositorName As String = CStr(enumerator.Current)
            Dim currentCompositor As ComponentAttributeGroup = DirectCast(subComponentAttributeGroups.Item(currentCompositorName), ComponentAttributeGroup)
            If type = "" OrElse currentCompositor.Type = type Then
                list.Add(currentCompositor)
            End If
        End While

        Return list.ToArray()
    End Function

    ''' <summary>
    ''' Parses the string into this instance, replacing its XML object and self group, and then adds
    ''' the parsed compositors to the current dictionary. It throws when the result holds no
    ''' compositors. The caller receives the live dictionary, not a copy.
    ''' </summary>
    Public Function GetSubComponentAttributeGroups(xmlStr As String) As IDictionary
        Dim xmlReader As XmlTextReader = Nothing
        Dim stringReader As IO.StringReader
        Try
            stringReader = New IO.StringReader(xmlStr)
            xmlReader = New XmlTextReader(stringReader)
        Finally
            If Not IsNothing(xmlReader) Then xmlReader.Close()
        End Try

        ' This is the reader that is actually parsed. The resolver is cleared so external
        ' references are not fetched.
        Try
            stringReader = New IO.StringReader(xmlStr)
            xmlReader = New XmlTextReader(stringReader)
            xmlReader.XmlResolver = Nothing
            readCdf(xmlReader, True)
        Finally
            xmlReader.Close()
        End Try

        initializeFromXmlDef()

        If subComponentAttributeGroups.Count = 0 Then
            Throw New ArgumentException("SubComponentAttributeGroups Doesnot contain ComponentAttributes")
        End If
        Return subComponentAttributeGroups
    End Function

    ''' <summary>
    ''' With ignoreException set, a missing name returns Nothing instead of throwing
    ''' ArgumentException.
    ''' </summary>
    Public Function GetCompositor(compositorName As String, Optional ignoreException As Boolean = False) As ComponentAttributeGroup
        If Not IsCompositorExisting(compositorName) Then
            If ignoreException Then
                Return Nothing
            Else
                Throw New ArgumentException("Compositor " + compositorName + " does not exist")
            End If
        End If
        Return subComponentAttributeGroups(compositorName)
    End Function

    ''' <summary>
    ''' True on the first group whose Type attribute is "Table". Reaching the end returns the
    ''' Boolean default, False.
    ''' </summary>
    Public Function HasTableControl() As Boolean
        Dim attrDict As DictionaryEntry
        Dim attrGrp As ComponentAttributeGroup
        For Each attrDict In subComponentAttributeGroups
            attrGrp = attrDict.Value

            If (attrGrp.IsAttributePresent("Type")) AndAlso attrGrp.GetAttribute("Type", Nothing) = "Table" Then
                Return True
            End If
        Next
    End Function

    Public Function HasRecordControl() As Boolean
        Dim attrDict As DictionaryEntry
        Dim attrGrp As ComponentAttributeGroup
        For Each attrDict In subComponentAttributeGroups
            attrGrp = attrDict.Value

            If (attrGrp.IsAttributePresent("Type")) AndAlso attrGrp.GetAttribute("Type", Nothing) = "Record" Then
                Return True
            End If
        Next
    End Function

    Public Function IsSelfAttributeExisting(attrName As String) As Boolean
        Return selfAttributeGroup.IsAttributePresent(attrName)
    End Function

    ''' <summary>
    ''' Pass-through attributes are kept as properties of the group, separate from its attributes,
    ''' which is why this uses IsPropertyExists and not IsAttributePresent.
    ''' </summary>
    Public Function IsCompositorPassThroughAttributeExisting(compositorName As String, attrName As String) As Boolean
        If Not IsCompositorExisting(compositorName) Then
            Throw New ArgumentException("Compositor " + compositorName + " does not exist")
        End If
        Dim CompositorAttributeGroup As ComponentAttributeGroup
        CompositorAttributeGroup = DirectCast(subComponentAttributeGroups(compositorName), ComponentAttributeGroup)
        Return CompositorAttributeGroup.IsPropertyExists(attrName, False)
    End Function

    Public Function IsCompositorAttributeExisting(compositorName As String, attrName As String) As Boolean
        If Not IsCompositorExisting(compositorName) Then
            Throw New ArgumentException("Compositor " + compositorName + " does not exist")
        End If
        Dim CompositorAttributeGroup As ComponentAttributeGroup
        CompositorAttributeGroup = DirectCast(subComponentAttributeGroups(compositorName), ComponentAttributeGroup)
        Return CompositorAttributeGroup.IsAttributePresent(attrName)
    End Function

    ''' <summary>
    ''' Returns the groups that match every name/value pair. Each name is checked first as an
    ''' attribute, then as a pass-through property; a name that is neither excludes the group.
    ''' Values are compared with String.Equals, which is case-sensitive. An empty list matches every
    ''' group. Example: {Type=Table} keeps only groups whose Type is exactly "Table".
    ''' </summary>
    Public Function SelectCompositors(queryAttributes As IList) As IList
        ' The queryAttributes is a array list of keyvalue pairs
        Dim retArrayList As IList

        ' No query specified - so return all attributes 
        If queryAttributes Is Nothing Then
            retArrayList = New ArrayList(subComponentAttributeGroups.Count)
            Dim attributeEntry As DictionaryEntry
            Dim allEntries As IDictionaryEnumerator
            allEntries = subComponentAttributeGroups.GetEnumerator
            Do While allEntries.MoveNext
                attributeEntry = allEntries.Current
                retArrayList.Add(attributeEntry.Value)
            Loop
            Return retArrayList
        End If

        ' Each item in queryAttributes must be a NameValuePair, or the For Each conversion below
        ' throws.
        retArrayList = New ArrayList(0)
        Dim entry As DictionaryEntry
        Dim attrGrp As ComponentAttributeGroup
        Dim entries As IDictionaryEnumerator
        entries = subComponentAttributeGroups.GetEnumerator
        Do While entries.MoveNext
            entry = entries.Current
            attrGrp = entry.Value
            Dim allAttributesMatch As Boolean = True

            Dim searchQ As ComponentDefinitionTypes.NameValuePair
            For Each searchQ In queryAttributes
                If (attrGrp.IsAttributePresent(searchQ.Name)) Then
                    Dim attributeValue As String = attrGrp.GetAttribute(searchQ.Name, Nothing)
                    ' A present attribute whose value is Nothing does not exclude the group; it is
                    ' treated as a match.
                    If attributeValue IsNot Nothing Then
                        If Not attributeValue.Equals(searchQ.Value) Then
                            allAttributesMatch = False
                            Exit For
                        End If
                    End If
                ElseIf (attrGrp.IsPropertyExists(searchQ.Name)) Then
                    ' Same rule as for attributes: a property whose value is Nothing counts as a
                    ' match.
                    Dim propertyValue As String = attrGrp.GetProperty(searchQ.Name).Value
                    If propertyValue IsNot Nothing Then
                        If Not propertyValue.Equals(searchQ.Value) Then
                            allAttributesMatch = False
                            Exit For
                        End If
                    End If
                Else
                    ' A query name missing from both attributes and properties rejects the group
                    ' at once.
                    allAttributesMatch = False
                    Exit For
                End If
            Next searchQ
            If allAttributesMatch Then
                retArrayList.Add(attrGrp)
            End If
        Loop
        Return retArrayList
    End Function

    ''' <summary>
    ''' Brings the XML object up to date from the groups and then serializes it. Calling this
    ''' changes the stored Self and ComposedOf as a side effect.
    ''' </summary>
    Public Function ToStrXml() As String
        Dim serializer As XmlSerializer
        Dim stringWriter As IO.StringWriter
        stringWriter = New IO.StringWriter
        Dim xmlSetting As New XmlWriterSettings
        ' The writer targets a StringWriter, so the XML declaration carries the StringWriter's
        ' UTF-16 encoding instead of this setting. PrintToFile rewrites the declaration for that
        ' reason.
        xmlSetting.Encoding = New UTF8Encoding
        Dim xmlWriter As XmlWriter
        xmlWriter = XmlWriter.Create(stringWriter, xmlSetting)

        serializer = New XmlSerializer(GetType(Generated.ComponentDefinition))
        ' RenewSelfXml must run before serializing, or the output would hold the Self from the
        ' last load or save.
        RenewSelfXml()
        xmlComponentDefinition.ComposedOf = getXmlComposedOf()
        serializer.Serialize(xmlWriter, xmlComponentDefinition)
        xmlWriter.Flush()
        xmlWriter.Close()
        Dim s As StringBuilder

        ' The writer is flushed and closed above, so the builder already holds the complete
        ' document.
        s = stringWriter.GetStringBuilder()
        stringWriter.Flush()
        stringWriter.Close()


        Return s.ToString
    End Function

    ''' <summary>
    ''' Same as ToStrXml, but the ComposedOf list is built from the given groups. The stored
    ''' dictionary is not changed.
    ''' </summary>
    Public Function ToStrXml(ByVal comps As ComponentAttributeGroup()) As String
        Dim serializer As XmlSerializer
        Dim stringWriter As IO.StringWriter
        stringWriter = New IO.StringWriter
        Dim xmlSetting As New XmlWriterSettings
        xmlSetting.Encoding = New UTF8Encoding
        Dim xmlWriter As XmlWriter
        xmlWriter = XmlWriter.Create(stringWriter, xmlSetting)

        serializer = New XmlSerializer(GetType(Generated.ComponentDefinition))
        RenewSelfXml()
        xmlComponentDefinition.ComposedOf = getXmlComposedOf(comps)
        serializer.Serialize(xmlWriter, xmlComponentDefinition)
        xmlWriter.Flush()
        xmlWriter.Close()
        Dim s As StringBuilder

        s = stringWriter.GetStringBuilder()
        stringWriter.Flush()
        stringWriter.Close()


        Return s.ToString
    End Function

    ''' <summary>
    ''' Reads the file at the remembered path, not the in-memory state, so unsaved edits are not
    ''' reflected. It needs an instance created with the path constructor.
    ''' </summary>
    Public Function ToXPathDocument() As XPath.XPathDocument

        Dim document As New XPath.XPathDocument(myCdfPath)

        Return document
    End Function

    ''' <summary>
    ''' Replaces the XML object with the parsed one and rebuilds the groups from it. No schema
    ''' validation is done on this path.
    ''' </summary>
    Public Sub FromStrXml(xmlStr As String)
        Dim xmlReader As XmlTextReader = Nothing
        Try

            Dim stringReader As New IO.StringReader(xmlStr)
            xmlReader = New XmlTextReader(stringReader)
            xmlReader.XmlResolver = Nothing
            readCdf(xmlReader)
        Finally
            xmlReader.Close()
        End Try
        ' This runs only after a successful readCdf. A parse failure propagates before any group
        ' is touched.
        initializeFromXmlDef()
    End Sub

    ''' <summary>
    ''' Builds a new definition from a file. The path is not remembered, so GetCdfPath on the result
    ''' is derived from Layout.
    ''' </summary>
    Public Shared Function FromFile(filePath As String) As ComponentDefinition

        Dim retVal As New ComponentDefinition()
        Dim xmlReader As XmlTextReader = Nothing


        Try
            ' StreamReader detects a byte-order mark and otherwise reads the file as UTF-8.
            Dim streamReader As New IO.StreamReader(filePath)
            xmlReader = New XmlTextReader(streamReader)
            xmlReader.XmlResolver = Nothing
            retVal.readCdf(xmlReader, False)
        Finally
            xmlReader.Close()
        End Try
        retVal.initializeFromXmlDef()

        Return retVal
    End Function

    ''' <summary>
    ''' Builds a definition holding only the compositors and the page definition from the XML. Self
    ''' attributes, layout definition and version come from the parameterless constructor, not from
    ''' the string.
    ''' </summary>
    Public Shared Function GetCompDefFromXMLStr(ByVal xmlStr As String) As ComponentDefinition
        Dim compDef As ComponentDefinition = Nothing
        Dim genDefinition As Generated.ComponentDefinition = Nothing
        Dim serializer As XmlSerializer = Nothing
        Dim reader As IO.StringReader = Nothing
        Dim xmlReader As XmlTextReader = Nothing
        Try
            reader = New IO.StringReader(xmlStr)
            xmlReader = New XmlTextReader(reader)
            xmlReader.XmlResolver = Nothing
            serializer = New XmlSerializer(GetType(Generated.ComponentDefinition))
            genDefinition = CType(serializer.Deserialize(xmlReader), Generated.ComponentDefinition)
            compDef = GetCompDefinition(genDefinition)
        Finally
            xmlReader.Close()
            serializer = Nothing
        End Try
        Return compDef
    End Function

    ''' <summary>
    ''' Compositors are keyed by their Name attribute. When two share a name, the first one wins and
    ''' the later ones are skipped. A group of type Page makes AddCompositor throw.
    ''' </summary>
    Private Shared Function GetCompDefinition(genDefinition As Generated.ComponentDefinition) As ComponentDefinition
        Dim compDef As New ComponentDefinition()
        If Not genDefinition.ComposedOf Is Nothing Then
            Dim aSubComp As ContainedComponentType
            Dim attrGrp As ComponentAttributeGroup
            For Each aSubComp In genDefinition.ComposedOf
                attrGrp = ComponentDefinitionRoutines.ConvertFromXmlCompositor(aSubComp)
                If Not compDef.IsCompositorExisting(attrGrp.GetAttribute("Name", Nothing)) Then
                    compDef.AddCompositor(attrGrp.GetAttribute("Name", Nothing), attrGrp)
                End If
            Next
        End If
        Dim pageDef As String

        ' Passing False stores the page definition text unchanged, without adding CDATA markers.
        pageDef = genDefinition.PageDefinition
        compDef.SetPageDefinition(pageDef, False)
        Return compDef
    End Function

    ' Used to print out contents into xml text file
    ' This method properly encodes these files.
    ' If this did not take care of a problem you had, please fix this one
    ' rather than creating another duplicate method.
    Public Sub PrintToFile(filePath As String)
        ' Parsing the version first makes a malformed version string fail with an exception before
        ' anything is written.
        Dim verNum As New System.Version(xmlComponentDefinition.Version)
        Dim xmlString As String = ToStrXml()
        Dim doc As New XmlDocument
        doc.LoadXml(xmlString)

        'we need to set the xml declaration encoding to utf-8
        Dim xmlnode As XmlNode = Nothing
        Dim readBack As ComponentDefinition = Nothing

        ' The declaration is replaced with one that says UTF-8. Exit For is needed because
        ' removing the node changes the child list being enumerated.
        For Each xmlnode In doc.ChildNodes
            If (xmlnode.NodeType = XmlNodeType.XmlDeclaration) Then
                doc.RemoveChild(xmlnode)
                doc.InsertBefore(doc.CreateXmlDeclaration("1.0", "UTF-8", "no"), doc.DocumentElement)
                Exit For
            End If
        Next

        ' The XmlDocument is handed to SharedUtils.WriteXmlFile for writing to disk.
        SharedUtils.WriteXmlFile(filePath, doc)

        ' ensure read back cdf file is valid
        ' The reload goes through the normal constructor, so a written file that cannot be
        ' deserialized surfaces as the InvalidOperationException from readCdf, after the file
        ' is already on disk.
        If IO.File.Exists(filePath) Then readBack = New ComponentDefinition(filePath)
    End Sub

    ''' <summary>
    ''' Validates the bytes against the schema, then parses them again from a fresh stream, because
    ''' the validating pass consumes the first reader. It returns an empty string, or throws
    ''' InvalidOperationException if validation or parsing fails.
    ''' </summary>
    Public Function FromXml(xmlBuffer As Byte()) As String
        Dim memStream As New IO.MemoryStream(xmlBuffer)
        Dim xmlReader As New XmlTextReader(memStream)
        ' A schema error stops the method here, before the XML object or the groups are replaced.
        validateCdf(xmlReader)
        xmlReader.Close()
        memStream.Close()
        memStream = New IO.MemoryStream(xmlBuffer)
        xmlReader = New XmlTextReader(memStream)
        xmlReader.XmlResolver = Nothing
        readCdf(xmlReader, False)
        xmlReader.Close()
        memStream.Close()
        initializeFromXmlDef()
        Return ""
    End Function

    ''' <summary>
    ''' Reads the whole document through a schema-validating reader, so any schema or
    ''' well-formedness error is raised. The error is rethrown as InvalidOperationException carrying
    ''' only the message.
    ''' </summary>
    Private Function validateCdf(xmlReader As XmlTextReader) As String
        Dim xmlValReader As XmlValidatingReader
        xmlValReader = New XmlValidatingReader(xmlReader)
        xmlValReader.ValidationType = ValidationType.Schema
        ' Only the first call loads the schema file. Later calls add the cached shared schema,
        ' which saves reading and compiling it again.
        If IsNothing(_CdfSchema) Then
            xmlValReader.Schemas.Add("http://www.galvavik.com/designer", SharedUtils.GetDesignerPath("XML", "CdfSchema.xsd"))
            _CdfSchema = xmlValReader.Schemas("http://www.galvavik.com/designer")
        Else
            xmlValReader.Schemas.Add(_CdfSchema)
        End If

        Try
            ' The loop does nothing itself; reading to the end is what drives the validation of
            ' every node.
            Do While xmlValReader.Read()
            Loop
        Catch ex As System.Exception
            Throw New InvalidOperationException(ex.Message)
        Finally
            xmlValReader.Close()
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Deserializes into the XML object, replacing it only when deserialization succeeds. Any
    ''' failure becomes an InvalidOperationException with the original message.
    ''' </summary>
    Private Sub readCdf(cdfReader As XmlTextReader, Optional Config As Boolean = False)
        Dim serializer As XmlSerializer

        Try
            If (Config) Then

                serializer = New XmlSerializer(GetType(Generated.ComponentDefinition))
                xmlComponentDefinition = CType(serializer.Deserialize(cdfReader), Generated.ComponentDefinition)
            Else
                serializer = New XmlSerializer(GetType(Generated.ComponentDefinition))
                xmlComponentDefinition = CType(serializer.Deserialize(cdfReader), Generated.ComponentDefinition)
            End If
        Catch ex As System.Exception
            Throw New InvalidOperationException(ex.Message)
        Finally
            serializer = Nothing
        End Try


    End Sub

#End Region

#Region "Advanced Querying - Used by Client to locate member attribute groups based on certain criteria" 'These are to generate the code

    ''' <summary>
    ''' Returns the stored page definition with every CDATA start and end marker removed wherever it
    ''' appears. Example: "&lt;![CDATA[&lt;div/&gt;]]&gt;" becomes "&lt;div/&gt;". Returns Nothing
    ''' when no definition is stored.
    ''' </summary>
    Public Function GetPageDefinition() As String
        If Not (xmlComponentDefinition Is Nothing) AndAlso Not (xmlComponentDefinition.PageDefinition Is Nothing) Then
            Dim ret As String

            ret = xmlComponentDefinition.PageDefinition
            ret = ret.Replace("<![CDATA[", "")
            ret = ret.Replace("]]>", "")
            Return ret
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the value of attributeName from the first Table group, in key order, that has it
    ''' with a non-Nothing value, or an empty string when no Table group has it.
    ''' </summary>
    Public Function GetAttributValueFromAttributeGroup(attributeName As String) As String

        Dim attributeEntry As DictionaryEntry
        Dim attrGrp As ComponentAttributeGroup
        For Each attributeEntry In subComponentAttributeGroups
            attrGrp = attributeEntry.Value
            If (attrGrp.IsAttributePresent("Type")) AndAlso attrGrp.GetAttribute("Type", Nothing) = "Table" AndAlso attrGrp.IsAttributePresent(attributeName) Then
                Dim retVal As String = attrGrp.GetAttribute(attributeName, Nothing)
                If Not (retVal Is Nothing) Then
                    Return retVal
                End If
            End If
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Panels are the groups whose Type is Table or Record, returned in key order.
    ''' </summary>
    Public Function GetPanels() As ComponentAttributeGroup()
        Dim ret As New ArrayList
        Dim agrp As ComponentAttributeGroup

        For Each agrp In subComponentAttributeGroups.Values
            If agrp.GetAttribute("Type", Nothing) = "Table" OrElse agrp.GetAttribute("Type", Nothing) = "Record" Then
                ret.Add(agrp)
            End If
        Next
        Return CType(ret.ToArray(GetType(ComponentAttributeGroup)), ComponentAttributeGroup())
    End Function

    ''' <summary>
    ''' Same selection as GetPanels, but returns each panel's Name.
    ''' </summary>
    Public Function GetPanelNames() As List(Of String)
        Dim ret As New List(Of String)
        Dim agrp As ComponentAttributeGroup

        For Each agrp In subComponentAttributeGroups.Values
            If agrp.GetAttribute("Type", Nothing) = "Table" OrElse agrp.GetAttribute("Type", Nothing) = "Record" Then
                ret.Add(agrp.Name)
            End If
        Next
        Return ret
    End Function

    ''' <summary>
    ''' Returns the FieldValue groups placed inside the named panel. With no controlTypes, every
    ''' such group is returned. Otherwise a group is kept when its FieldDisplayStyle equals one of
    ''' the types. An empty panel name always gives an empty array.
    ''' </summary>
    Public Function GetFieldValues(panelControlName As String, ParamArray controlTypes As String()) As ComponentAttributeGroup()
        Dim ret As New ArrayList

        If panelControlName = "" Then

        Else
            For Each agrp As ComponentAttributeGroup In subComponentAttributeGroups.Values
                If agrp.GetAttribute("Type", Nothing) = "FieldValue" Then
                    If agrp.GetAttribute("InsideControl", "") = panelControlName Then
                        ' An omitted ParamArray arrives as an empty array. Nothing is also
                        ' accepted, and both mean that no filter on display style is applied.
                        If controlTypes Is Nothing OrElse controlTypes.Length = 0 Then
                            ret.Add(agrp)
                        Else
                            ' A group is added once for each matching entry. Example: types
                            ' {"Image", "Image"} return an Image field twice.
                            For Each controlType As String In controlTypes
                                If agrp.GetAttribute("FieldDisplayStyle", "") = controlType Then
                                    ret.Add(agrp)
                                End If
                            Next
                        End If

                    End If
                End If
            Next
        End If

        Return CType(ret.ToArray(GetType(ComponentAttributeGroup)), ComponentAttributeGroup())
    End Function

    ''' <summary>
    ''' Returns the first FieldValue in the panel, in key order, whose Field attribute equals
    ''' fieldName, or Nothing when there is none.
    ''' </summary>
    Public Function GetFieldValue(panelControlName As String, fieldName As String) As ComponentAttributeGroup
        Dim agrps As ComponentAttributeGroup() = GetFieldValues(panelControlName, New String() {})

        For Each agrp As ComponentAttributeGroup In agrps
            If agrp.IsAttributePresent("Field") AndAlso agrp.GetAttribute("Field", Nothing) = fieldName Then
                Return agrp
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Finds the ImageButton in the same panel whose ControlToUpdate property names the FieldValue
    ''' of the given field. It returns Nothing when that field value or such a button is missing.
    ''' </summary>
    Public Function GetQuickAddButton(panelControlName As String, fieldName As String) As ComponentAttributeGroup
        Dim controlToUpdate As ComponentAttributeGroup = GetFieldValue(panelControlName, fieldName)
        If (controlToUpdate Is Nothing) Then Return Nothing

        For Each agrp As ComponentAttributeGroup In subComponentAttributeGroups.Values
            If agrp.GetAttribute("Type", Nothing) = "ImageButton" AndAlso agrp.GetAttribute("InsideControl", "") = panelControlName Then

                ' The button is linked to the field by the field value's Name, not by the field
                ' name.
                If (agrp.IsPropertyExists("ControlToUpdate")) AndAlso agrp.GetPropertyString("ControlToUpdate") = controlToUpdate.Name Then
                    Return agrp
                End If
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns every group of type DataSource, wherever it is placed.
    ''' </summary>
    Public Function GetAllDataSources() As ComponentAttributeGroup()
        Dim ret As New ArrayList

        For Each agrp As ComponentAttributeGroup In subComponentAttributeGroups.Values
            If agrp.GetAttribute("Type", Nothing) = "DataSource" Then
                ret.Add(agrp)
            End If
        Next
        Return CType(ret.ToArray(GetType(ComponentAttributeGroup)), ComponentAttributeGroup())
    End Function

    ''' <summary>
    ''' Returns the panel's field value for fieldName only when it is displayed as an Image, and
    ''' Nothing otherwise.
    ''' </summary>
    Public Function GetImageField(panelControlName As String, fieldName As String) As ComponentAttributeGroup
        Dim controlToUpdate As ComponentAttributeGroup = GetFieldValue(panelControlName, fieldName)
        If (controlToUpdate Is Nothing) Then Return Nothing

        ' GetFieldValue already found the panel's FieldValue for the field; it must also be shown as Image.
        If controlToUpdate.GetAttribute("FieldDisplayStyle", "") = "Image" Then Return controlToUpdate
        Return Nothing

    End Function

    ''' <summary>
    ''' Returns the panel's field value for fieldName only when it is displayed as a FileUpload, and
    ''' Nothing otherwise.
    ''' </summary>
    Public Function GetFileUploadField(panelControlName As String, fieldName As String) As ComponentAttributeGroup
        Dim controlToUpdate As ComponentAttributeGroup = GetFieldValue(panelControlName, fieldName)
        If (controlToUpdate Is Nothing) Then Return Nothing

        ' GetFieldValue already found the panel's FieldValue for the field; it must also be shown as FileUpload.
        If controlToUpdate.GetAttribute("FieldDisplayStyle", "") = "FileUpload" Then Return controlToUpdate
        Return Nothing

    End Function

    Public Function GetFileUploadFields() As ComponentAttributeGroup()
        Dim ret As New ArrayList

        For Each agrp As ComponentAttributeGroup In subComponentAttributeGroups.Values
            'If the FieldValue has a property "FilenameField", it is a FileUpload field
            If agrp.GetAttribute("Type", Nothing) = "FieldValue" AndAlso agrp.IsPropertyExists("FilenameField") Then
                ret.Add(agrp)
            End If
        Next
        Return CType(ret.ToArray(GetType(ComponentAttributeGroup)), ComponentAttributeGroup())
    End Function

    ''' <summary>
    ''' Panel-level buttons are ImageButtons inside the panel that are not linked to a field through
    ''' ControlToUpdate and are not inside the item template. GetRowButtons returns the complement
    ''' among the same unlinked buttons.
    ''' </summary>
    Public Function GetPanelButtons(panelControlName As String) As ComponentAttributeGroup()
        Dim ret As New ArrayList
        Dim insideItemTemplate As Boolean
        For Each agrp As ComponentAttributeGroup In subComponentAttributeGroups.Values
            If agrp.GetAttribute("Type", Nothing) = "ImageButton" AndAlso agrp.GetAttribute("InsideControl", "") = panelControlName Then

                ' Buttons with ControlToUpdate are quick-add buttons, found through
                ' GetQuickAddButton, so they are excluded here.
                If (Not (agrp.IsPropertyExists("ControlToUpdate"))) Then
                    insideItemTemplate = False
                    ' A missing InsideItemTemplate counts as False. Text other than True or False
                    ' makes Boolean.Parse throw.
                    If agrp.IsAttributePresent("InsideItemTemplate") Then
                        insideItemTemplate = Boolean.Parse(agrp.GetAttribute("InsideItemTemplate", Nothing))
                    End If
                    If Not insideItemTemplate Then
                        ret.Add(agrp)
                    End If


                End If
            End If
        Next
        Return CType(ret.ToArray(GetType(ComponentAttributeGroup)), ComponentAttributeGroup())

    End Function

    ''' <summary>
    ''' Row buttons are the unlinked ImageButtons of the panel whose InsideItemTemplate is True, so
    ''' each row of the panel repeats them.
    ''' </summary>
    Public Function GetRowButtons(panelControlName As String) As ComponentAttributeGroup()
        Dim ret As New ArrayList
        Dim insideItemTemplate As Boolean
        For Each agrp As ComponentAttributeGroup In subComponentAttributeGroups.Values
            If agrp.GetAttribute("Type", Nothing) = "ImageButton" AndAlso agrp.GetAttribute("InsideControl", "") = panelControlName Then

                If (Not (agrp.IsPropertyExists("ControlToUpdate"))) Then
                    insideItemTemplate = False
                    If agrp.IsAttributePresent("InsideItemTemplate") Then
                        insideItemTemplate = Boolean.Parse(agrp.GetAttribute("InsideItemTemplate", Nothing))
                    End If
                    If insideItemTemplate Then
                        ret.Add(agrp)
                    End If
                End If
            End If
        Next
        Return CType(ret.ToArray(GetType(ComponentAttributeGroup)), ComponentAttributeGroup())

    End Function

    ''' <summary>
    ''' Labels are the FieldSort and Literal groups inside the panel. An empty panel name gives an
    ''' empty array.
    ''' </summary>
    Public Function GetFieldLabels(panelControlName As String) As ComponentAttributeGroup()
        Dim ret As New ArrayList

        If panelControlName = "" Then

        Else
            For Each agrp As ComponentAttributeGroup In subComponentAttributeGroups.Values
                If agrp.GetAttribute("Type", Nothing) = "FieldSort" OrElse (agrp.GetAttribute("Type", Nothing) = "Literal") Then

                    If agrp.GetAttribute("InsideControl", "") = panelControlName Then
                        ret.Add(agrp)
                    End If
                End If
            Next
        End If
        Return CType(ret.ToArray(GetType(ComponentAttributeGroup)), ComponentAttributeGroup())
    End Function

    ''' <summary>
    ''' Collects the panel's groups of type Button, plus any group of another type whose
    ''' Button-CommandName property is "Search".
    ''' </summary>
    Public Function GetSearchButtons(panelControlName As String) As ComponentAttributeGroup()
        Dim ret As New ArrayList

        If panelControlName = "" Then

        Else
            For Each agrp As ComponentAttributeGroup In subComponentAttributeGroups.Values
                ' The InsideControl test applies to both alternatives, because the parenthesized
                ' Or is evaluated before the AndAlso.
                If (agrp.GetAttribute("Type", Nothing) = "Button" OrElse (agrp.IsPropertyExists("Button-CommandName") AndAlso agrp.GetPropertyString("Button-CommandName", Nothing) = "Search")) AndAlso agrp.GetAttribute("InsideControl", "") = panelControlName Then
                    ret.Add(agrp)
                End If
            Next
        End If
        Return CType(ret.ToArray(GetType(ComponentAttributeGroup)), ComponentAttributeGroup())
    End Function

    ''' <summary>
    ''' Returns the first label in the panel, in key order, whose Field attribute equals fieldName,
    ''' or Nothing when there is none.
    ''' </summary>
    Public Function GetFieldLabel(panelControlName As String, fieldName As String) As ComponentAttributeGroup
        Dim agrps As ComponentAttributeGroup() = GetFieldLabels(panelControlName)
        For Each agrp As ComponentAttributeGroup In agrps
            If agrp.IsAttributePresent("Field") AndAlso agrp.GetAttribute("Field", Nothing) = fieldName Then
                Return agrp
            End If
        Next
        Return Nothing

    End Function

    ''' <summary>
    ''' Returns the SearchFilter groups inside the panel. An empty panel name gives an empty array.
    ''' </summary>
    Public Function GetSearchFilters(panelControlName As String) As ComponentAttributeGroup()
        Dim ret As New ArrayList

        If panelControlName = "" Then

        Else
            For Each agrp As ComponentAttributeGroup In subComponentAttributeGroups.Values
                If agrp.GetAttribute("Type", Nothing) = "SearchFilter" AndAlso agrp.GetAttribute("InsideControl", "") = panelControlName Then

                    ret.Add(agrp)
                End If
            Next
        End If
        Return CType(ret.ToArray(GetType(ComponentAttributeGroup)), ComponentAttributeGroup())
    End Function


    ''' <summary>
    ''' Returns the first FieldFilter or DateFilter in the panel, in key order, that has the given
    ''' Field and FilterOperator properties and also has a FieldDisplayStyle attribute. It returns
    ''' Nothing when no filter matches or the panel name is empty.
    ''' </summary>
    Public Function GetFilter(panelControlName As String, fieldName As String, filterOperator As String) As ComponentAttributeGroup
        Dim ret As New ArrayList
        If panelControlName = "" Then

        Else
            For Each agrp As ComponentAttributeGroup In subComponentAttributeGroups.Values
                If (agrp.GetAttribute("Type", Nothing) = "FieldFilter" OrElse agrp.GetAttribute("Type", Nothing) = "DateFilter") Then

                    ' A filter without the InternalUse:Table or Field property is never returned.
                    ' The same requirement applies in GetFilters and GetAllFilters.
                    If (agrp.GetAttribute("InsideControl", "") = panelControlName) AndAlso agrp.IsPropertyExists("InternalUse:Table") AndAlso agrp.IsPropertyExists("Field") Then

                        If agrp.GetPropertyString("Field") = fieldName AndAlso agrp.IsAttributePresent("FieldDisplayStyle") AndAlso agrp.IsPropertyExists("FilterOperator") AndAlso agrp.GetPropertyString("FilterOperator") = filterOperator Then
                            Return agrp
                        End If

                    End If

                End If
            Next
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the first Selection group in the panel shown as a CheckBox, DropDownList or
    ''' RadioButtonList, in key order, or Nothing when there is none.
    ''' </summary>
    Public Function GetShowSelectedFilter(panelControlName As String) As ComponentAttributeGroup
        If panelControlName = "" Then

        Else
            For Each agrp As ComponentAttributeGroup In subComponentAttributeGroups.Values
                If (agrp.GetAttribute("Type", Nothing) = "Selection" AndAlso agrp.GetAttribute("InsideControl", "") = panelControlName) Then

                    ' The default of "Label" makes a group without FieldValueStyle fail all three
                    ' comparisons.
                    If (agrp.GetAttribute("FieldValueStyle", "Label") = "CheckBox" OrElse agrp.GetAttribute("FieldValueStyle", "Label") = "DropDownList" OrElse agrp.GetAttribute("FieldValueStyle", "Label") = "RadioButtonList") Then
                        Return agrp
                    End If

                End If
            Next
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Same conditions as GetFilter, without the match on field and operator: every table-bound
    ''' filter in the panel that has a FieldDisplayStyle.
    ''' </summary>
    Public Function GetFilters(panelControlName As String) As ComponentAttributeGroup()
        Dim ret As New ArrayList
        If panelControlName = "" Then

        Else
            For Each agrp As ComponentAttributeGroup In subComponentAttributeGroups.Values
                If (agrp.GetAttribute("Type", Nothing) = "FieldFilter" OrElse agrp.GetAttribute("Type", Nothing) = "DateFilter") Then

                    If (agrp.GetAttribute("InsideControl", "") = panelControlName) AndAlso agrp.IsPropertyExists("InternalUse:Table") AndAlso agrp.IsPropertyExists("Field") AndAlso agrp.IsAttributePresent("FieldDisplayStyle") Then
                        ret.Add(agrp)
                    End If

                End If
            Next
        End If

        Return CType(ret.ToArray(GetType(ComponentAttributeGroup)), ComponentAttributeGroup())
    End Function

    ''' <summary>
    ''' Unlike GetFilters, this ignores the panel and does not require FieldDisplayStyle. Only the
    ''' InternalUse:Table and Field properties are needed.
    ''' </summary>
    Public Function GetAllFilters() As ComponentAttributeGroup()
        Dim ret As New ArrayList
        For Each agrp As ComponentAttributeGroup In subComponentAttributeGroups.Values
            If (agrp.GetAttribute("Type", Nothing) = "FieldFilter" OrElse agrp.GetAttribute("Type", Nothing) = "DateFilter") Then

                If (agrp.IsPropertyExists("InternalUse:Table")) AndAlso agrp.IsPropertyExists("Field") Then
                    ret.Add(agrp)
                End If
            End If
        Next

        Return CType(ret.ToArray(GetType(ComponentAttributeGroup)), ComponentAttributeGroup())
    End Function


    ''' <summary>
    ''' Tables whose PanelStyle is one of the five ShowManyToMany styles, returned in key order.
    ''' </summary>
    Public Function GetAllTablesWithJoins() As ComponentAttributeGroup()
        Dim ret As New ArrayList

        For Each agrp As ComponentAttributeGroup In subComponentAttributeGroups.Values
            If agrp.GetAttribute("Type", Nothing) = "Table" Then

                If (agrp.GetAttribute("PanelStyle", Nothing) = "ShowManyToMany_Child" OrElse agrp.GetAttribute("PanelStyle", Nothing) = "ShowManyToMany_EditRecord" OrElse agrp.GetAttribute("PanelStyle", Nothing) = "ShowManyToMany_GroupBy" OrElse agrp.GetAttribute("PanelStyle", Nothing) = "ShowManyToMany_EnhancedWithDetailBelow" OrElse agrp.GetAttribute("PanelStyle", Nothing) = "ShowManyToMany_Record") Then
                    ret.Add(agrp)
                End If
            End If
        Next

        Return CType(ret.ToArray(GetType(ComponentAttributeGroup)), ComponentAttributeGroup())
    End Function


    ''' <summary>
    ''' Returns every group whose InsideControl equals the name. Nothing is treated as "", so
    ''' Nothing or "" returns the groups that have no InsideControl attribute, because the default
    ''' is also "".
    ''' </summary>
    Public Function GetInsideControls(panelControlName As String) As ComponentAttributeGroup()
        If panelControlName Is Nothing Then
            panelControlName = ""
        End If
        Dim ret As New ArrayList
        Dim agrp As ComponentAttributeGroup
        For Each agrp In subComponentAttributeGroups.Values
            If agrp.GetAttribute("InsideControl", "") = panelControlName Then
                ret.Add(agrp)
            End If
        Next
        Return CType(ret.ToArray(GetType(ComponentAttributeGroup)), ComponentAttributeGroup())
    End Function

    ''' <summary>
    ''' Unlike the one-argument overload, an empty name returns nothing, and a group needs an
    ''' explicit InsideControl attribute to qualify.
    ''' </summary>
    Public Function GetInsideControls(panelControlName As String, insideItemTemplate As Boolean) As ComponentAttributeGroup()
        Dim ret As New ArrayList
        If panelControlName = "" Then

        Else

            For Each agrp As ComponentAttributeGroup In subComponentAttributeGroups.Values
                If (agrp.IsAttributePresent("InsideControl") AndAlso agrp.GetAttribute("InsideControl", Nothing) = panelControlName) Then

                    ' Compares the group's InsideItemTemplate member, so the same panel can be
                    ' split into row-level and panel-level controls.
                    If agrp.InsideItemTemplate = insideItemTemplate Then
                        ret.Add(agrp)
                    End If
                End If
            Next
        End If
        Return CType(ret.ToArray(GetType(ComponentAttributeGroup)), ComponentAttributeGroup())
    End Function

#End Region


    ''' <summary>
    ''' Same marker stripping as GetPageDefinition, applied to the layout definition.
    ''' </summary>
    Public Function GetLayoutDefinition() As String
        If Not (xmlComponentDefinition Is Nothing) AndAlso Not (xmlComponentDefinition.LayoutDefinition Is Nothing) Then
            Dim ret As String

            ret = xmlComponentDefinition.LayoutDefinition

            ret = ret.Replace("<![CDATA[", "")
            ret = ret.Replace("]]>", "")
            Return ret

        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Parses the stored version. A two-part string gets ".0" appended, so "3.1" becomes 3.1.0. Any
    ''' parse failure is reported as ArgumentException. Returns Nothing when there is no XML object.
    ''' </summary>
    Public Function GetVersion() As System.Version
        Dim verInStr As String
        Dim ver As System.Version = Nothing
        Try
            If Not (xmlComponentDefinition Is Nothing) Then

                verInStr = xmlComponentDefinition.Version
                ' Two parts would leave Build at -1; appending ".0" keeps it comparable with
                ' versions written by SetVersion.
                If verInStr.Split("."c).Length = 2 Then
                    verInStr += ".0"
                End If

                ver = New System.Version(verInStr)
            End If
        Catch ex As System.Exception
            ' Parse errors and a missing version string both end here, and the original exception
            ' is not kept.
            Throw New ArgumentException("Incorrect version for the current page")
        End Try

        Return ver
    End Function

    ' Maintained for generating code for callbacks
    Public Function GetVersionInString() As String
        ' A version made only of whitespace is reported as an empty string.
        If Not (xmlComponentDefinition Is Nothing) Then
            If xmlComponentDefinition.Version.Trim() = "" Then
                Return ""
            End If
            Return xmlComponentDefinition.Version
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Stores major.minor.build. The revision is dropped, and an undefined build (-1) becomes 0.
    ''' Example: Version(3, 1) is stored as "3.1.0".
    ''' </summary>
    Public Sub SetVersion(version As System.Version)
        xmlComponentDefinition.Version = version.Major.ToString() & "." & version.Minor.ToString() & "." & Math.Max(version.Build, 0).ToString()
    End Sub

    ''' <summary>
    ''' "First" means first in sorted key order, not in document order.
    ''' </summary>
    Public Function GetFirstRecordPanel() As ComponentAttributeGroup
        Dim attributeEntry As DictionaryEntry
        Dim attrGrp As ComponentAttributeGroup
        For Each attributeEntry In subComponentAttributeGroups
            attrGrp = attributeEntry.Value
            If (attrGrp.IsAttributePresent("Type")) AndAlso attrGrp.GetAttribute("Type", Nothing) = "Record" Then
                Return attrGrp
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the first Table group in sorted key order, or Nothing when there is none.
    ''' </summary>
    Public Function GetFirstTablePanel1() As ComponentAttributeGroup
        Dim attributeEntry As DictionaryEntry
        Dim attrGrp As ComponentAttributeGroup
        For Each attributeEntry In subComponentAttributeGroups
            attrGrp = attributeEntry.Value
            If (attrGrp.IsAttributePresent("Type")) AndAlso attrGrp.GetAttribute("Type", Nothing) = "Table" Then
                Return attrGrp
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' With makeCdataFlg set, the text is wrapped in CDATA markers, which GetPageDefinition strips
    ''' again. Nothing is stored when no XML object exists.
    ''' </summary>
    Public Sub SetPageDefinition(pageDef As String, makeCdataFlg As Boolean)
        If Not (xmlComponentDefinition Is Nothing) Then
            If makeCdataFlg Then
                pageDef = "<![CDATA[" & pageDef & "]]>"
            End If
            xmlComponentDefinition.PageDefinition = pageDef
        End If
    End Sub

    ''' <summary>
    ''' Layout counterpart of SetPageDefinition, with the same wrapping rule.
    ''' </summary>
    Public Sub SetLayoutDefinition(layoutDef As String, makeCdataFlg As Boolean)
        If Not (xmlComponentDefinition Is Nothing) Then
            If (makeCdataFlg) Then
                layoutDef = "<![CDATA[" & layoutDef & "]]>"
            End If
            xmlComponentDefinition.LayoutDefinition = layoutDef
        End If
    End Sub

    ''' <summary>
    ''' Returns the list stored under the SpecifiedItems attribute of the named FieldValue, or
    ''' Nothing when the group has no such entry. It throws ArgumentException for an unknown
    ''' compositor.
    ''' </summary>
    Public Function GetFVEnumerations(fvCompositorName As String) As ArrayList
        If (Not subComponentAttributeGroups.Contains(fvCompositorName)) Then
            Throw New ArgumentException("FieldValue Compositor " & fvCompositorName & " not found")
        End If
        Dim fvAttrGrp As ComponentAttributeGroup
        fvAttrGrp = subComponentAttributeGroups(fvCompositorName)
        Dim attributes As IDictionary
        attributes = fvAttrGrp.GetAttributes()
        Dim key As String
        Dim enumArry As ArrayList = Nothing
        Dim attributeEntry As DictionaryEntry
        ' The attribute dictionary is scanned for the key. The stored value must be an ArrayList
        ' for the assignment to succeed.
        For Each attributeEntry In attributes
            key = attributeEntry.Key
            If (key.Equals("SpecifiedItems")) Then
                enumArry = attributeEntry.Value
                Exit For
            End If
        Next
        Return enumArry
    End Function

    ''' <summary>
    ''' Returns defaultAttribute when the group lacks the attribute. An unknown compositor throws
    ''' ArgumentException instead.
    ''' </summary>
    Public Function GetCompositorAttribute(compositorName As String, attributeName As String, Optional defaultAttribute As String = Nothing) As String
        If (Not subComponentAttributeGroups.Contains(compositorName)) Then
            Throw New ArgumentException("Compositor " & compositorName & " not found")
        End If
        Dim CompositorAttribute As ComponentAttributeGroup
        CompositorAttribute = subComponentAttributeGroups(compositorName)
        Dim retAttr As String
        retAttr = CompositorAttribute.GetAttribute(attributeName, defaultAttribute)
        Return retAttr
    End Function

    ''' <summary>
    ''' Reads a pass-through value from the group's properties. An unknown compositor throws
    ''' ArgumentException.
    ''' </summary>
    Public Function GetCompositorPassthroughAttribute(compositorName As String, attributeName As String) As String
        If (Not subComponentAttributeGroups.Contains(compositorName)) Then
            Throw New ArgumentException("Compositor " & compositorName & " not found")
        End If
        Dim CompositorAttribute As ComponentAttributeGroup
        CompositorAttribute = subComponentAttributeGroups(compositorName)
        Dim retAttr As String
        retAttr = CompositorAttribute.GetProperty(attributeName, False).Value
        Return retAttr
    End Function

    ''' <summary>
    ''' Without a remembered path, the path is built from the Layout attribute with everything after
    ''' its last dot replaced by ".xml". A derived path with no dot makes Substring throw.
    ''' </summary>
    Public Function GetCdfPath() As String
        If (IsNothing(myCdfPath)) Then
            Dim pagesPath As String = SharedUtils.GetApplicationPath(xmlComponentDefinition.Self.Layout, "", "")
            ' Example: a layout path ending in "Orders.html" yields the same path ending in
            ' "Orders.xml".
            Return pagesPath.Substring(0, pagesPath.LastIndexOf(".")) & ".xml"
        End If
        Return myCdfPath
    End Function

    ''' <summary>
    ''' Looks next to the definition file for a layout file with the same base name. The ".html"
    ''' file is preferred over ".htm". Returns Nothing when neither exists.
    ''' </summary>
    Public Function GetLayoutPath() As String
        Dim thisCdfPath As String
        thisCdfPath = GetCdfPath()
        If thisCdfPath Is Nothing Then
            thisCdfPath = SharedUtils.GetApplicationPath(xmlComponentDefinition.Self.Layout, "", "")
        End If
        Dim pathWithoutExt As String
        pathWithoutExt = thisCdfPath.Substring(0, thisCdfPath.LastIndexOf("."))
        ' Example: for ".../Orders.xml", ".../Orders.html" is checked first and ".../Orders.htm"
        ' second.
        If IO.File.Exists(pathWithoutExt & ".html") Then
            Return pathWithoutExt & ".html"
        End If
        If IO.File.Exists(pathWithoutExt & ".htm") Then
            Return pathWithoutExt & ".htm"
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Same search as GetLayoutPath, but returns the shared base path without an extension, or
    ''' Nothing when no layout file exists.
    ''' </summary>
    Public Function GetLayoutPathWithoutExt() As String
        Dim thisCdfPath As String
        thisCdfPath = GetCdfPath()
        If thisCdfPath Is Nothing Then
            thisCdfPath = SharedUtils.GetApplicationPath(xmlComponentDefinition.Self.Layout, "", "")
        End If
        Dim pathWithoutExt As String

        pathWithoutExt = thisCdfPath.Substring(0, thisCdfPath.LastIndexOf("."))
        If IO.File.Exists(pathWithoutExt & ".html") Then
            Return pathWithoutExt
        End If
        If IO.File.Exists(pathWithoutExt & ".htm") Then
            Return pathWithoutExt
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the live dictionary, so changes made through it change this definition directly,
    ''' without the checks that AddCompositor applies.
    ''' </summary>
    Public Function GetAttributeGroups() As IDictionary
        Return subComponentAttributeGroups
    End Function

    ''' <summary>
    ''' Returns the self group's own list, so edits to it are saved on the next ToStrXml.
    ''' </summary>
    Public Function GetEventBindingsForSelf() As IList
        Return selfAttributeGroup.eventBindings
    End Function

    ''' <summary>
    ''' Returns defaultVal when the self group lacks the attribute.
    ''' </summary>
    Public Function GetSelfAttribute(attributeName As String, Optional defaultVal As String = Nothing) As String
        Return selfAttributeGroup.GetAttribute(attributeName, defaultVal)
    End Function

    Public Function GetDeviceSize() As String
        Return xmlComponentDefinition.Self.DeviceSize
    End Function

    Public Function GetMasterLayout() As String
        Return xmlComponentDefinition.Self.MasterLayout
    End Function

    ''' <summary>
    ''' The test is a case-sensitive substring match on the Description, so "gallery" in lowercase
    ''' does not count.
    ''' </summary>
    Public Function IsGallery() As Boolean
        If xmlComponentDefinition.Self.Description.Contains("Gallery") Then
            Return True
        End If
        Return False
    End Function

#End Region


#Region "Basic Mutators"

    ''' <summary>
    ''' An empty name is treated like a missing one. With ignoreException set, it returns False
    ''' instead of throwing.
    ''' </summary>
    Public Function RemoveCompositor(compositorName As String, Optional ignoreException As Boolean = False) As Boolean
        ' Checking for "" first avoids a dictionary lookup for an empty name.
        If compositorName = "" OrElse Not IsCompositorExisting(compositorName) Then
            If ignoreException Then
                Return False
            Else
                Throw New ArgumentException("Compositor " + compositorName + " does not exist")
            End If
        End If
        subComponentAttributeGroups.Remove(compositorName)
        Return True
    End Function

    ''' <summary>
    ''' Throws ArgumentException for an unknown compositor; otherwise it always returns True,
    ''' whether or not the attribute existed.
    ''' </summary>
    Public Function RemoveCompositorAttribute(compositorName As String, attributeName As String) As Boolean
        If (Not subComponentAttributeGroups.Contains(compositorName)) Then
            Throw New ArgumentException("Compositor " & compositorName & " not found")
        End If
        Dim CompositorAttribute As ComponentAttributeGroup
        CompositorAttribute = subComponentAttributeGroups(compositorName)
        CompositorAttribute.RemoveAttribute(attributeName, False)
        Return True
    End Function

    Public Function RemoveSelfAttribute(attributeName As String) As Boolean
        Return selfAttributeGroup.RemoveAttribute(attributeName, False)
    End Function

    ''' <summary>
    ''' Removes one pass-through property, matching the name case-insensitively when ignoreCase is
    ''' set. It always returns True for a known compositor.
    ''' </summary>
    Public Function RemoveCompositorPassthroughAttribute(compositorName As String, passthroughAttributeName As String, Optional ignoreCase As Boolean = False) As Boolean
        If (Not subComponentAttributeGroups.Contains(compositorName)) Then
            Throw New ArgumentException("Compositor " & compositorName & " not found")
        End If
        Dim CompositorAttributeGroup As ComponentAttributeGroup
        CompositorAttributeGroup = subComponentAttributeGroups(compositorName)
        CompositorAttributeGroup.RemoveProperty(passthroughAttributeName, ignoreCase)
        Return True
    End Function

    ''' <summary>
    ''' Clears all pass-through properties of the compositor, leaving its attributes as they are.
    ''' </summary>
    Public Sub RemoveCompositorPassthroughAttributes(compositorName As String)
        If (Not subComponentAttributeGroups.Contains(compositorName)) Then
            Throw New ArgumentException("Compositor " & compositorName & " not found")
        End If
        Dim CompositorAttributeGroup As ComponentAttributeGroup
        CompositorAttributeGroup = subComponentAttributeGroups(compositorName)
        CompositorAttributeGroup.ClearProperties()
    End Sub

    ''' <summary>
    ''' Renaming is an update of the Name attribute. UpdateCompositorAttribute then re-keys the
    ''' entry and refuses a name that another compositor already holds.
    ''' </summary>
    Public Function RenameCompositor(oldCompositorName As String, newCompositorName As String) As Boolean
        If Not subComponentAttributeGroups.Contains(oldCompositorName) Then
            Throw New ArgumentException("Compositor " & oldCompositorName & " is not found in Self")
        End If
        Return UpdateCompositorAttribute(oldCompositorName, "Name", newCompositorName)
    End Function

    ''' <summary>
    ''' The group is stored under compositorName as given. Other lookups and re-keying use the
    ''' group's Name attribute, so the two should agree.
    ''' </summary>
    Public Sub AddCompositor(compositorName As String, attrGroup As ComponentAttributeGroup)
        Dim attrGrpType As String
        attrGrpType = attrGroup.GetAttribute("Type", Nothing)
        ' The page itself lives in the self group, so a group of type Page is refused as a
        ' compositor.
        If attrGrpType = "Page" Then
            Throw New ArgumentException("Can not add Page type as a compositor")
        End If

        If (subComponentAttributeGroups.Contains(compositorName)) Then
            Throw New ArgumentException("Compositor " & compositorName & " has already been added to Self")
        End If
        subComponentAttributeGroups.Add(compositorName, attrGroup)
        ' The parent is set only after both checks pass, so a refused group keeps its old parent.
        attrGroup.setParent(Me)
    End Sub

    ''' <summary>
    ''' Replaces any compositor stored under the name. The old entry is removed before AddCompositor
    ''' runs, so if the new group is refused, for example because it is of type Page, the old one is
    ''' already gone.
    ''' </summary>
    Public Sub AddOrUpdateCompositor(compositorName As String, attrGroup As ComponentAttributeGroup)
        If (subComponentAttributeGroups.Contains(compositorName)) Then
            RemoveCompositor(compositorName, False)
        End If
        AddCompositor(compositorName, attrGroup)
    End Sub

    ''' <summary>
    ''' The name is not checked here. A name outside the list in RenewSelfXml makes the next
    ''' ToStrXml throw ArgumentException.
    ''' </summary>
    Public Sub CreateOrUpdateSelfAttribute(attributeName As String, attributeValue As String)
        selfAttributeGroup.CreateOrUpdateAttribute(attributeName, attributeValue)
    End Sub

    ''' <summary>
    ''' Returns the self group's result for the update without interpreting it.
    ''' </summary>
    Public Function UpdateSelfAttribute(attributeName As String, attributeValue As String) As Boolean
        Dim ret As Boolean
        ret = selfAttributeGroup.UpdateAttribute(attributeName, attributeValue)
        Return ret
    End Function

    ''' <summary>
    ''' Throws ArgumentException for an unknown compositor, and otherwise returns the group's own
    ''' create-or-update result.
    ''' </summary>
    Public Function CreateOrUpdateCompositorAttribute(compositorName As String, attributeName As String, attributeValue As String) As Boolean
        If (Not subComponentAttributeGroups.Contains(compositorName)) Then
            Throw New ArgumentException("Compositor " & compositorName & " not found")
        End If
        Dim CompositorAttribute As ComponentAttributeGroup
        CompositorAttribute = subComponentAttributeGroups(compositorName)
        Return CompositorAttribute.CreateOrUpdateAttribute(attributeName, attributeValue)
    End Function


    ''' <summary>
    ''' Sets a pass-through property, matching an existing name case-insensitively when ignoreCase
    ''' is set. It always returns True for a known compositor.
    ''' </summary>
    Public Function CreateOrUpdateCompositorPassthroughAttribute(compositorName As String, attributeName As String, attributeValue As String, Optional ignoreCase As Boolean = False) As Boolean
        If (Not subComponentAttributeGroups.Contains(compositorName)) Then
            Throw New ArgumentException("Compositor " & compositorName & " not found")
        End If
        Dim CompositorAttributeGroup As ComponentAttributeGroup
        CompositorAttributeGroup = subComponentAttributeGroups(compositorName)
        CompositorAttributeGroup.AddOrModifyProperty(attributeName, attributeValue, ignoreCase)
        Return True
    End Function

    ''' <summary>
    ''' Overload that also records the value type, given as text. The name is matched
    ''' case-sensitively.
    ''' </summary>
    Public Function CreateOrUpdateCompositorPassthroughAttribute(compositorName As String, attributeName As String, attributeValue As String, attributeType As String) As Boolean
        If (Not subComponentAttributeGroups.Contains(compositorName)) Then
            Throw New ArgumentException("Compositor " & compositorName & " not found")
        End If
        Dim CompositorAttributeGroup As ComponentAttributeGroup
        CompositorAttributeGroup = subComponentAttributeGroups(compositorName)
        CompositorAttributeGroup.AddOrModifyProperty(attributeName, attributeValue, attributeType, False)
        Return True
    End Function

    ''' <summary>
    ''' Overload that takes the value type as a PassThroughValueType. The name is matched
    ''' case-sensitively.
    ''' </summary>
    Public Function CreateOrUpdateCompositorPassthroughAttribute(compositorName As String, attributeName As String, attributeValue As String, attributeType As PassThroughValueType) As Boolean
        If (Not subComponentAttributeGroups.Contains(compositorName)) Then
            Throw New ArgumentException("Compositor " & compositorName & " not found")
        End If
        Dim CompositorAttributeGroup As ComponentAttributeGroup
        CompositorAttributeGroup = subComponentAttributeGroups(compositorName)
        CompositorAttributeGroup.AddOrModifyProperty(attributeName, attributeValue, attributeType, False)
        Return True
    End Function

    ''' <summary>
    ''' Stores the list under SpecifiedItems in the dictionary returned by GetAttributes, replacing
    ''' any list already there. GetFVEnumerations reads it back.
    ''' </summary>
    Public Function CreateOrUpdateFVEnumerations(fvCompositorName As String, enumerations As ArrayList) As Boolean
        If (Not subComponentAttributeGroups.Contains(fvCompositorName)) Then
            Throw New ArgumentException("Compositor " & fvCompositorName & " not found")
        End If
        Dim fvAttrGrp As ComponentAttributeGroup
        fvAttrGrp = subComponentAttributeGroups(fvCompositorName)
        Dim attributes As IDictionary
        attributes = fvAttrGrp.GetAttributes()
        ' The Contains check picks between assigning to an existing key and adding a new one.
        If (attributes.Contains("SpecifiedItems")) Then
            attributes("SpecifiedItems") = enumerations
        Else
            attributes.Add("SpecifiedItems", enumerations)
        End If

        Return True
    End Function

    ''' <summary>
    ''' After the update the entry is re-keyed under the group's current Name, which is how a
    ''' "Name" change moves the compositor to its new key. A Name that another compositor
    ''' holds is refused before anything changes.
    ''' </summary>
    Public Function UpdateCompositorAttribute(compositorName As String, attributeName As String, attributeValue As String) As Boolean
        ' Throws ArgumentException for an unknown compositor before any change is made.
        If (Not subComponentAttributeGroups.Contains(compositorName)) Then
            Throw New ArgumentException("Compositor " & compositorName & " not found")
        End If
        Dim CompositorAttribute As ComponentAttributeGroup
        CompositorAttribute = subComponentAttributeGroups(compositorName)
        ' The IsNot test lets a compositor be given its own current name again without being
        ' refused as a duplicate.
        If attributeName = "Name" AndAlso subComponentAttributeGroups.Contains(attributeValue) AndAlso subComponentAttributeGroups(attributeValue) IsNot CompositorAttribute Then
            Throw New ArgumentException("Compositor " & attributeValue & " has already been added to Self")
        End If
        Dim ret As Boolean
        ret = CompositorAttribute.UpdateAttribute(attributeName, attributeValue)
        ' The entry is always removed and added back, even when the Name did not change. Example:
        ' renaming "Button1" to "SaveButton" removes key "Button1" and adds the same group under
        ' "SaveButton".
        If (subComponentAttributeGroups.Contains(compositorName)) Then
            subComponentAttributeGroups.Remove(compositorName)
        End If
        ' The new key comes from the Name attribute after the update. A group without a Name
        ' attribute gives a Nothing key, which SortedList.Add rejects.
        subComponentAttributeGroups.Add(CompositorAttribute.GetAttribute("Name", Nothing), CompositorAttribute)
        Return ret
    End Function

    ''' <summary>
    ''' Replaces the compositor's query definition outright and always returns True for a known
    ''' compositor.
    ''' </summary>
    Public Function setQueryDefinitionInCompositor(compositorName As String, queryDefinition As ComponentDefinitionTypes.QueryDefinition) As Boolean
        If (Not subComponentAttributeGroups.Contains(compositorName)) Then
            Throw New ArgumentException("Compositor " & compositorName & " not found")
        End If
        Dim CompositorAttribute As ComponentAttributeGroup
        CompositorAttribute = subComponentAttributeGroups(compositorName)
        CompositorAttribute.QueryDefinition = queryDefinition
        Return True
    End Function

    ''' <summary>
    ''' An ArrayList is adopted by reference, so later changes the caller makes to it change the
    ''' self bindings too. Any other IList has its items copied into the existing list.
    ''' </summary>
    Public Function setEventBindingsInSelf(eventBindings As IList) As Boolean
        If TypeOf eventBindings Is ArrayList Then
            selfAttributeGroup.eventBindings = CType(eventBindings, ArrayList)
        Else
            selfAttributeGroup.eventBindings.Clear()
            selfAttributeGroup.eventBindings.AddRange(eventBindings)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Same adopt-or-copy rule as setEventBindingsInSelf, applied to the named compositor after
    ''' checking that it exists.
    ''' </summary>
    Public Function setEventBindingsInCompositor(compositorName As String, eventBindings As IList) As Boolean
        If (Not subComponentAttributeGroups.Contains(compositorName)) Then
            Throw New ArgumentException("Compositor " & compositorName & " not found")
        End If
        Dim CompositorAttribute As ComponentAttributeGroup
        CompositorAttribute = subComponentAttributeGroups(compositorName)
        If TypeOf eventBindings Is ArrayList Then
            CompositorAttribute.eventBindings = CType(eventBindings, ArrayList)
        Else
            CompositorAttribute.eventBindings.Clear()
            CompositorAttribute.eventBindings.AddRange(eventBindings)
        End If

        Return True
    End Function
#End Region


End Class
