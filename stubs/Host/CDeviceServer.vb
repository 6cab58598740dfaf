' Stand-in of the host's data server (IGUIDataServer of MIDETRA.DTM.GUI.Interface.Remoting), with
' its identification data (IGUIIdentificationData) and application-area data (IGUIApplicationArea):
' everything is read from a device description file (XML, see example/device.xml).
Imports System.IO
Imports System.Xml.Linq
Imports MIDETRA.DTM.GUI.Interface
Imports MIDETRA.DTM.GUI.Interface.Remoting

Namespace Global.HostStandIn

    Public Class CDeviceServer
        Implements IGUIDataServer, IDisposable

#Region "Fields"
        Private m_Mirror As CDeviceMirror
        Private m_Environment As CDeviceEnvironment
        Private m_Identification As CDeviceIdentification
        Private m_ApplicationData As CDeviceApplicationData
        Private m_Root As CDeviceGroup
        Private m_Groups As New Dictionary(Of String, CDeviceGroup)
        Private m_Tables As New Dictionary(Of String, Hashtable)
        Private m_MainTable As New Hashtable
        Private m_Texts As New List(Of XElement)
        Private m_HelpEntries As New Hashtable
#End Region

        ''' <summary>The control that Init was called on; every callback goes to it.</summary>
        Public Property Control As IGUIControl
        ''' <summary>The language id whose texts are given (entries without a language fit any).</summary>
        Public Property Language As Integer
        ''' <summary>False stands for a host without a dictionary: GetDictionaryTexts then gives Nothing.</summary>
        Public Property HasDictionary As Boolean = True

#Region "Loading"
        ''' <summary>Loads a device description file; throws when it is missing or unreadable.</summary>
        Public Shared Function Load(ByVal aPath As String) As CDeviceServer
            Dim fullPath As String = Path.GetFullPath(aPath)
            Return Parse(File.ReadAllText(fullPath), Path.GetDirectoryName(fullPath))
        End Function

        ''' <summary>
        ''' Reads a device description; relative file paths in it are taken from aBaseDirectory.
        ''' Throws when a group key is repeated, a value does not fit its type or an action's
        ''' target is missing.
        ''' </summary>
        Public Shared Function Parse(ByVal aXml As String, ByVal aBaseDirectory As String) As CDeviceServer
            Dim server As New CDeviceServer
            Dim device As XElement = XDocument.Parse(aXml).Root
            Dim ident As XElement = device.Element("identification")
            If ident Is Nothing Then ident = New XElement("identification")
            server.m_Identification = New CDeviceIdentification(Attr(ident, "line1"), Attr(ident, "line2"), Attr(ident, "line3"), _
                FilePath(aBaseDirectory, Attr(ident, "deviceImage")), FilePath(aBaseDirectory, Attr(ident, "companyImage")), _
                Attr(ident, "deviceUrl"), Attr(ident, "companyUrl"))
            server.m_Environment = New CDeviceEnvironment(aBaseDirectory, IsTrue(Attr(ident, "privateDialogs", "true")))
            server.m_Mirror = New CDeviceMirror(server)
            server.m_Mirror.Level = Integer.Parse(Attr(device, "userLevel", "0"))
            Dim actions As New List(Of XElement)
            ' The data-set root (key "") holds every top-level group. The first is the navigation
            ' root; further ones (e.g. _MAIN) are reached by key only.
            Dim dataSet As New CDeviceGroup("", "", Nothing, False)
            server.m_Groups("") = dataSet
            server.m_Root = server.ReadGroup(device.Element("group"), dataSet, actions)
            For Each element As XElement In device.Elements("group").Skip(1)
                server.ReadGroup(element, dataSet, actions)
            Next
            For Each element As XElement In actions
                server.ResolveAction(element)
            Next
            For Each table As XElement In device.Elements("table")
                server.m_Tables(Attr(table, "name")) = Entries(table)
            Next
            If device.Element("main") IsNot Nothing Then server.m_MainTable = Entries(device.Element("main"))
            server.m_Texts.AddRange(device.Elements("text"))
            server.m_Texts.AddRange(device.Elements("dictionary"))
            For Each help As XElement In device.Elements("help")
                server.m_HelpEntries(server.m_HelpEntries.Count.ToString()) = New String() {Attr(help, "name"), FilePath(aBaseDirectory, Attr(help, "file"))}
            Next
            server.m_ApplicationData = New CDeviceApplicationData(Images(device, "valueimage", aBaseDirectory), Images(device, "parameterimage", aBaseDirectory), IsTrue(Attr(device, "showInvisible")))
            Return server
        End Function

        Private Function ReadGroup(ByVal aElement As XElement, ByVal aParent As CDeviceGroup, ByVal aActions As List(Of XElement)) As CDeviceGroup
            If aElement Is Nothing Then Throw New FormatException("The device has no group.")
            Dim key As String = Attr(aElement, "key")
            If key.Length = 0 OrElse m_Groups.ContainsKey(key) Then Throw New FormatException("Group key '" & key & "' is empty or repeated.")
            Dim group As New CDeviceGroup(key, Attr(aElement, "label", key), aParent, IsTrue(Attr(aElement, "direct")))
            m_Groups(key) = group
            group.IsControl = IsTrue(Attr(aElement, "control"))
            For Each element As XElement In aElement.Elements()
                If element.Name = "group" Then
                    ReadGroup(element, group, aActions)
                ElseIf element.Name = "parameter" Then
                    Dim source As ParameterSource = CType([Enum].Parse(GetType(ParameterSource), Attr(element, "source", "Device"), True), ParameterSource)
                    Dim param As New CDeviceParameter(group, Attr(element, "name"), Attr(element, "label", Attr(element, "name")), Attr(element, "short"), _
                        Attr(element, "unit"), Attr(element, "type", "String"), Attr(element, "options").Split("|"c), IsTrue(Attr(element, "writeable")), _
                        IsTrue(Attr(element, "visible", "true")), Integer.Parse(Attr(element, "level", "0")), source, Integer.Parse(Attr(element, "icon", "-1")))
                    param.CacheValue = Checked(param, Attr(element, "value"))
                    param.DeviceValue = Checked(param, Attr(element, "device", param.CacheValue))
                    param.State = CType([Enum].Parse(GetType(ParameterState), Attr(element, "state", "Initial"), True), ParameterState)
                    group.Parameters.Add(param)
                    If param.IsAction Then aActions.Add(element)
                End If
            Next
            Return group
        End Function

        ''' <summary>An action's target: a parameter of its group by name, or GROUPKEY.NAME.</summary>
        Private Sub ResolveAction(ByVal aElement As XElement)
            Dim group As CDeviceGroup = m_Groups(Attr(aElement.Parent, "key"))
            Dim action As CDeviceParameter = group.GetParameter(Attr(aElement, "name"))
            Dim target As String = Attr(aElement, "target")
            action.ActionTarget = group.GetParameter(target)
            If action.ActionTarget Is Nothing Then action.ActionTarget = FindParameter(target)
            If action.ActionTarget Is Nothing Then Throw New FormatException("Action " & action.Name & ": no target parameter '" & target & "'.")
            action.ActionValue = Checked(action.ActionTarget, Attr(aElement, "set"))
        End Sub

        Private Shared Function Checked(ByVal aParameter As CDeviceParameter, ByVal aValue As String) As String
            If Not aParameter.Fits(aValue) Then Throw New FormatException("Parameter " & aParameter.Name & ": '" & aValue & "' is not a " & aParameter.DataType & ".")
            Return aValue
        End Function

        Private Shared Function Attr(ByVal aElement As XElement, ByVal aName As String, Optional ByVal aDefault As String = "") As String
            Dim attribute As XAttribute = aElement.Attribute(aName)
            If attribute Is Nothing Then Return aDefault
            Return attribute.Value
        End Function

        Private Shared Function IsTrue(ByVal aText As String) As Boolean
            Return String.Compare(aText, "true", True) = 0
        End Function

        Private Shared Function FilePath(ByVal aBaseDirectory As String, ByVal aFile As String) As String
            If aFile.Length = 0 OrElse aBaseDirectory Is Nothing Then Return aFile
            Return Path.Combine(aBaseDirectory, aFile)
        End Function

        Private Shared Function Entries(ByVal aTable As XElement) As Hashtable
            Dim table As New Hashtable
            For Each entry As XElement In aTable.Elements("entry")
                table(Attr(entry, "key")) = Attr(entry, "value")
            Next
            Return table
        End Function

        Private Shared Function Images(ByVal aDevice As XElement, ByVal aName As String, ByVal aBaseDirectory As String) As Hashtable
            Dim table As New Hashtable
            For Each image As XElement In aDevice.Elements(aName)
                table(Attr(image, "index")) = FilePath(aBaseDirectory, Attr(image, "file"))
            Next
            Return table
        End Function
#End Region

#Region "Stand-in data"
        Public ReadOnly Property Root() As CDeviceGroup
            Get
                Return m_Root
            End Get
        End Property

        Public ReadOnly Property DeviceMirror() As CDeviceMirror
            Get
                Return m_Mirror
            End Get
        End Property

        Public ReadOnly Property Environment() As CDeviceEnvironment
            Get
                Return m_Environment
            End Get
        End Property

        Public Function FindGroup(ByVal aKey As String) As CDeviceGroup
            Dim group As CDeviceGroup = Nothing
            If aKey IsNot Nothing Then m_Groups.TryGetValue(aKey, group)
            Return group
        End Function

        ''' <summary>A parameter by "GROUPKEY.NAME"; Nothing when there is none.</summary>
        Public Function FindParameter(ByVal aPath As String) As CDeviceParameter
            Dim dot As Integer = aPath.LastIndexOf("."c)
            If dot < 0 Then Return Nothing
            Dim group As CDeviceGroup = FindGroup(aPath.Substring(0, dot))
            If group Is Nothing Then Return Nothing
            Return group.GetParameter(aPath.Substring(dot + 1))
        End Function

        ''' <summary>
        ''' The text of a key for the current language, else the one without a language, else the
        ''' key itself.
        ''' </summary>
        Private Function Text(ByVal aElementName As String, ByVal aKey As String) As String
            For Each id As String In New String() {Language.ToString(), ""}
                For Each element As XElement In m_Texts
                    If element.Name = aElementName AndAlso Attr(element, "key") = aKey AndAlso Attr(element, "language") = id Then Return Attr(element, "value")
                Next
            Next
            Return aKey
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            m_Mirror.StopTimers()
        End Sub
#End Region

#Region "IGUIDataServer"
        Public ReadOnly Property Mirror() As IGUIMirror Implements IGUIDataServer.Mirror
            Get
                Return m_Mirror
            End Get
        End Property

        Public ReadOnly Property IdentificationData() As IGUIIdentificationData Implements IGUIDataServer.IdentificationData
            Get
                Return m_Identification
            End Get
        End Property

        Public ReadOnly Property ApplicationData() As IGUIApplicationArea Implements IGUIDataServer.ApplicationData
            Get
                Return m_ApplicationData
            End Get
        End Property

        Public ReadOnly Property IsRemote() As Boolean Implements IGUIDataServer.IsRemote
            Get
                Return False
            End Get
        End Property

        ''' <summary>A copy of a configuration table; empty when the file has none.</summary>
        Public Function GetTableEntries(ByVal aTableName As String) As Hashtable Implements IGUIDataServer.GetTableEntries
            Dim table As Hashtable = Nothing
            If m_Tables.TryGetValue(aTableName, table) Then Return New Hashtable(table)
            Return New Hashtable
        End Function

        Public Function GetMainTableEntries() As Hashtable Implements IGUIDataServer.GetMainTableEntries
            Return New Hashtable(m_MainTable)
        End Function

        Public Function GetLanguageText(ByVal aKey As String) As String Implements IGUIDataServer.GetLanguageText
            Return Text("text", aKey)
        End Function

        ''' <summary>The texts of the keys, in their order.</summary>
        Public Function GetDictionaryTexts(ByVal aDictionary As String, ByVal aKeys() As String) As String() Implements IGUIDataServer.GetDictionaryTexts
            If Not HasDictionary Then Return Nothing
            Dim texts(aKeys.Length - 1) As String
            For i As Integer = 0 To aKeys.Length - 1
                texts(i) = Text("dictionary", aKeys(i))
            Next
            Return texts
        End Function

        ''' <summary>Index → {help name, file path}.</summary>
        Public Function GetHelpMenuEntries() As Hashtable Implements IGUIDataServer.GetHelpMenuEntries
            Return New Hashtable(m_HelpEntries)
        End Function
#End Region

    End Class

    ''' <summary>Stand-in of IGUIIdentificationData: the header lines and pictures ("" when none).</summary>
    Public Class CDeviceIdentification
        Implements IGUIIdentificationData

        Private m_Lines() As String

        Public Sub New(ByVal aLine1 As String, ByVal aLine2 As String, ByVal aLine3 As String, ByVal aDeviceImage As String, _
                       ByVal aCompanyImage As String, ByVal aDeviceUrl As String, ByVal aCompanyUrl As String)
            m_Lines = New String() {aLine1, aLine2, aLine3, aDeviceImage, aCompanyImage, aDeviceUrl, aCompanyUrl}
        End Sub

        Public ReadOnly Property Line1Text() As String Implements IGUIIdentificationData.Line1Text
            Get
                Return m_Lines(0)
            End Get
        End Property

        Public ReadOnly Property Line2Text() As String Implements IGUIIdentificationData.Line2Text
            Get
                Return m_Lines(1)
            End Get
        End Property

        Public ReadOnly Property Line3Text() As String Implements IGUIIdentificationData.Line3Text
            Get
                Return m_Lines(2)
            End Get
        End Property

        Public ReadOnly Property DeviceImagePath() As String Implements IGUIIdentificationData.DeviceImagePath
            Get
                Return m_Lines(3)
            End Get
        End Property

        Public ReadOnly Property CompanyImagePath() As String Implements IGUIIdentificationData.CompanyImagePath
            Get
                Return m_Lines(4)
            End Get
        End Property

        Public ReadOnly Property DeviceImageUrlPath() As String Implements IGUIIdentificationData.DeviceImageUrlPath
            Get
                Return m_Lines(5)
            End Get
        End Property

        Public ReadOnly Property CompanyImageUrlPath() As String Implements IGUIIdentificationData.CompanyImageUrlPath
            Get
                Return m_Lines(6)
            End Get
        End Property

    End Class

    ''' <summary>Stand-in of IGUIApplicationArea: index → icon file path tables, never Nothing.</summary>
    Public Class CDeviceApplicationData
        Implements IGUIApplicationArea

        Private m_ValueImages As Hashtable
        Private m_ParameterImages As Hashtable
        Private m_ShowInvisible As Boolean

        Public Sub New(ByVal aValueImages As Hashtable, ByVal aParameterImages As Hashtable, ByVal aShowInvisible As Boolean)
            m_ValueImages = aValueImages
            m_ParameterImages = aParameterImages
            m_ShowInvisible = aShowInvisible
        End Sub

        Public ReadOnly Property ValueImageList() As Hashtable Implements IGUIApplicationArea.ValueImageList
            Get
                Return m_ValueImages
            End Get
        End Property

        Public ReadOnly Property ParameterImageList() As Hashtable Implements IGUIApplicationArea.ParameterImageList
            Get
                Return m_ParameterImages
            End Get
        End Property

        Public ReadOnly Property ShowInvisibleParameter() As Boolean Implements IGUIApplicationArea.ShowInvisibleParameter
            Get
                Return m_ShowInvisible
            End Get
        End Property

    End Class

End Namespace
