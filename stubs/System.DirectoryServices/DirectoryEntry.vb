' Stand-in for IIS's ADSI provider (System.DirectoryServices with IIS://machine/W3SVC/... paths).
' It keeps the metabase in an XML file, named by the environment variable METABASE_PATH (default:
' metabase.xml beside this assembly): <Key Name Class> elements nested as the metabase's keys, each
' property a <Property Name> element with one <Value> a value. Only the members GalriTra calls.
Imports System.Xml

Namespace System.DirectoryServices

    Public Class DirectoryEntry
        Private ReadOnly sPath As String
        Private ReadOnly aKeys As String()
        Private ReadOnly sNewClass As String
        Private oProperties As PropertyCollection

        Public Sub New(ByVal path As String)
            Me.New(path, Nothing)
        End Sub

        Friend Sub New(ByVal path As String, ByVal sClass As String)
            sPath = path
            sNewClass = sClass
            ' "IIS://machine/W3SVC/1/Root" gives W3SVC, 1, Root; the machine is this one.
            Dim aParts As String() = path.Substring(path.IndexOf(":") + 1).Trim("/"c).Split("/"c)
            aKeys = aParts.Skip(1).Where(Function(s) s <> "").ToArray()
        End Sub

        Public ReadOnly Property Path As String
            Get
                Return sPath
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return aKeys(aKeys.Length - 1)
            End Get
        End Property

        Public ReadOnly Property SchemaClassName As String
            Get
                ' For an entry from Children.Add that is not yet committed, this reads the
                ' metabase file and throws, whereas ADSI returns the class that Add was given.
                Return GetNode().GetAttribute("Class")
            End Get
        End Property

        Public ReadOnly Property Properties As PropertyCollection
            Get
                If oProperties Is Nothing Then
                    oProperties = New PropertyCollection
                    If sNewClass Is Nothing Then
                        For Each oProp As XmlElement In GetNode().SelectNodes("Property")
                            ' Values come back as the text of their Value elements, so numbers and
                            ' flags read as String in this stub, while IIS's ADSI provider returns
                            ' them typed by the metabase schema.
                            oProperties(oProp.GetAttribute("Name")).AddRange(oProp.SelectNodes("Value").Cast(Of XmlNode).Select(Function(n) CObj(n.InnerText)).ToArray())
                        Next
                    End If
                End If
                Return oProperties
            End Get
        End Property

        Public ReadOnly Property Children As DirectoryEntries
            Get
                Return New DirectoryEntries(Me)
            End Get
        End Property

        Public Shared Function Exists(ByVal path As String) As Boolean
            Return New DirectoryEntry(path).FindNode(Metabase.Load()) IsNot Nothing
        End Function

        ''' <summary>Writes the changed properties; a new entry's key is created here.</summary>
        Public Sub CommitChanges()
            Dim oDoc As XmlDocument = Metabase.Load()
            Dim oNode As XmlElement = FindNode(oDoc)
            If oNode Is Nothing Then
                Dim oParent As XmlElement = New DirectoryEntry(Parent).FindNode(oDoc)
                If oParent Is Nothing OrElse sNewClass Is Nothing Then Throw New DirectoryServicesCOMException("The system cannot find the path specified: " & sPath)
                oNode = oDoc.CreateElement("Key")
                oNode.SetAttribute("Name", Name)
                oNode.SetAttribute("Class", sNewClass)
                oParent.AppendChild(oNode)
            End If
            For Each sName As String In Properties.PropertyNames
                Dim oProp As XmlElement = oNode.SelectSingleNode("Property[@Name='" & sName & "']")
                If oProp Is Nothing Then
                    oProp = oDoc.CreateElement("Property")
                    oProp.SetAttribute("Name", sName)
                    oNode.PrependChild(oProp)
                End If
                oProp.RemoveAll()
                oProp.SetAttribute("Name", sName)
                For Each oValue As Object In Properties(sName)
                    oProp.AppendChild(oDoc.CreateElement("Value")).InnerText = Convert.ToString(oValue)
                Next
            Next
            Metabase.Save(oDoc)
        End Sub

        ''' <summary>AppCreate makes the entry an application (in process when its argument is True).</summary>
        Public Function Invoke(ByVal methodName As String, ByVal ParamArray args As Object()) As Object
            ' Only AppCreate is carried out; ADSI's other IIS methods, such as AppDelete or
            ' AppUnload, throw NotSupportedException in this stub.
            If methodName <> "AppCreate" Then Throw New NotSupportedException(methodName)
            Properties("AppRoot").Value = "/LM/" & String.Join("/", aKeys)
            Properties("AppIsolated").Value = If(CBool(args(0)), 0, 1)
            CommitChanges()
            Return Nothing
        End Function

        Friend ReadOnly Property Parent As String
            Get
                Return sPath.Substring(0, sPath.LastIndexOf("/"))
            End Get
        End Property

        Friend Function GetNode() As XmlElement
            Dim oNode As XmlElement = FindNode(Metabase.Load())
            If oNode Is Nothing Then Throw New DirectoryServicesCOMException("The system cannot find the path specified: " & sPath)
            Return oNode
        End Function

        Friend Function FindNode(ByVal oDoc As XmlDocument) As XmlElement
            Dim oNode As XmlElement = oDoc.DocumentElement
            For Each sKey As String In aKeys
                oNode = oNode.SelectNodes("Key").Cast(Of XmlElement).FirstOrDefault(Function(k) String.Compare(k.GetAttribute("Name"), sKey, True) = 0)
                If oNode Is Nothing Then Return Nothing
            Next
            Return oNode
        End Function
    End Class

    Public Class DirectoryEntries
        Implements IEnumerable

        Private ReadOnly oParent As DirectoryEntry

        Friend Sub New(ByVal parent As DirectoryEntry)
            oParent = parent
        End Sub

        Public Function Find(ByVal name As String, ByVal schemaClassName As String) As DirectoryEntry
            Dim oEntry As New DirectoryEntry(oParent.Path & "/" & name)
            If oEntry.SchemaClassName <> schemaClassName Then Throw New DirectoryServicesCOMException(name & " is not a " & schemaClassName)
            Return oEntry
        End Function

        Public Function Add(ByVal name As String, ByVal schemaClassName As String) As DirectoryEntry
            Return New DirectoryEntry(oParent.Path & "/" & name, schemaClassName)
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return oParent.GetNode().SelectNodes("Key").Cast(Of XmlElement).Select(Function(k) New DirectoryEntry(oParent.Path & "/" & k.GetAttribute("Name"))).GetEnumerator()
        End Function
    End Class

    Public Class PropertyCollection
        Private ReadOnly oValues As New Dictionary(Of String, PropertyValueCollection)(StringComparer.OrdinalIgnoreCase)

        Default Public ReadOnly Property Item(ByVal propertyName As String) As PropertyValueCollection
            Get
                If Not oValues.ContainsKey(propertyName) Then oValues(propertyName) = New PropertyValueCollection
                Return oValues(propertyName)
            End Get
        End Property

        Public ReadOnly Property PropertyNames As ICollection
            Get
                Return oValues.Keys.ToArray()
            End Get
        End Property
    End Class

    Public Class PropertyValueCollection
        Inherits List(Of Object)

        ''' <summary>Setting an index just past the end adds the value.</summary>
        Default Public Shadows Property Item(ByVal index As Integer) As Object
            Get
                Return MyBase.Item(index)
            End Get
            Set(ByVal value As Object)
                If index = Count Then Add(value) Else MyBase.Item(index) = value
            End Set
        End Property

        ''' <summary>One value alone, an array for several.</summary>
        Public Property Value As Object
            Get
                If Count = 1 Then Return Me(0)
                Return If(Count = 0, Nothing, ToArray())
            End Get
            Set(ByVal value As Object)
                Clear()
                ' Nothing is added here as one value and is written as an empty Value element on
                ' commit, whereas in System.DirectoryServices setting Value to Nothing clears the
                ' property.
                If TypeOf value Is Array Then AddRange(CType(value, Array).Cast(Of Object)) Else Add(value)
            End Set
        End Property
    End Class

    Public Class DirectoryServicesCOMException
        Inherits Runtime.InteropServices.COMException

        Public Sub New(ByVal message As String)
            MyBase.New(message, &H80070003)
        End Sub
    End Class

    Friend Module Metabase
        Private ReadOnly Property FilePath As String
            Get
                Dim sFile As String = Environment.GetEnvironmentVariable("METABASE_PATH")
                If String.IsNullOrEmpty(sFile) Then sFile = IO.Path.Combine(IO.Path.GetDirectoryName(GetType(Metabase).Assembly.Location), "metabase.xml")
                Return sFile
            End Get
        End Property

        Function Load() As XmlDocument
            Dim oDoc As New XmlDocument
            If File.Exists(FilePath) Then oDoc.Load(FilePath) Else oDoc.LoadXml("<Metabase/>")
            Return oDoc
        End Function

        Sub Save(ByVal oDoc As XmlDocument)
            oDoc.Save(FilePath)
        End Sub
    End Module
End Namespace
