' Stand-in for the Icarus API (ICAPICOM) of the host cost estimator, which is a whole program and
' is not rebuilt. It works over one plain XML file per project, <ProjectsDir>\<project>.xml; see
' sample\projects\Sample.xml for its layout. Only the members that the program calls are here.
Imports System.Xml

Namespace AspenTech.Interop.AspenIcarus.ICAPICOM

    Public Enum icObjectClassType
        icClassProjectArea = 201
        icClassFlowsheetArea = 205
        icClassProjectComponent = 301
        icClassEMLComponent = 302
        icClassStreamUser = 311
        icClassStreamSimulator = 312
        icClassStreamPremap = 313
        icClassStreamUtility = 314
        icClassInstallBulkAdjustment = 321
        icClassInstallBulkSetPipeItem = 322
        icClassUnitOperation = 405
    End Enum

    Public Enum icTypeRelation
        icRelationParts = 1
    End Enum

    Public Enum icTypeConnection
        icConnectionStream = 1
    End Enum

    Public Enum icDirection
        icIN = 1
        icOUT = 2
    End Enum

    Public Class System
        Public Property KeyCode As String

        Public Function Initialize() As Integer
            Return 1
        End Function

        ' A sign-in stand-in: every user is accepted.
        Public Function Login(user As String, ByRef err As Integer) As Integer
            err = 0
            Return 1
        End Function

        ' The folders come from the environment variables of the same names.
        Public Function GetDirEntry(name As String) As String
            Dim dir As String = Environment.GetEnvironmentVariable(name)
            If String.IsNullOrEmpty(dir) Then Throw New ArgumentException("No directory entry " & name)
            Return dir
        End Function

        Public Function Terminate() As Integer
            Return 1
        End Function
    End Class

    Public Class Project
        Friend Doc As XmlDocument
        Private file As String

        Public Function Open(system As System, projectName As String, scenarioName As String) As Integer
            file = IO.Path.Combine(system.GetDirEntry("ProjectsDir"), projectName & ".xml")
            If Not IO.File.Exists(file) Then Return 0
            Doc = New XmlDocument
            Doc.Load(file)
            If Doc.DocumentElement.GetAttribute("Scenario") = scenarioName Then Return 1
            Doc = Nothing
            Return 0
        End Function

        Public ReadOnly Property IsValid As Boolean
            Get
                Return Doc IsNot Nothing
            End Get
        End Property

        ' Units live in the project file itself, so there is nothing to load.
        Public Sub LoadUnits()
        End Sub

        Public Sub UnloadUnits()
        End Sub

        Public Sub Close()
            Doc = Nothing
        End Sub

        Friend Sub Save()
            Doc.Save(file)
        End Sub

        Public ReadOnly Property Areas As ICObjects
            Get
                Return ICObjects.Of(Me, Doc.DocumentElement.SelectNodes("ProjectArea"))
            End Get
        End Property

        Public ReadOnly Property SimCase As SimCase
            Get
                Return New SimCase(Me)
            End Get
        End Property
    End Class

    Public Class SimCase
        Friend ReadOnly Owner As Project
        Friend Node As XmlElement

        Friend Sub New(proj As Project)
            Owner = proj
        End Sub

        Public Function Open() As Integer
            Node = CType(Owner.Doc.DocumentElement.SelectSingleNode("SimCase"), XmlElement)
            Return If(Node Is Nothing, 0, 1)
        End Function

        Public ReadOnly Property FlowsheetAreas As IICObjects
            Get
                Return ICObjects.Of(Owner, Node.SelectNodes("FlowsheetArea"))
            End Get
        End Property
    End Class

    Public Interface IICObject
        ReadOnly Property ObjectName As String
        Function Open(Optional name As String = "", Optional classType As icObjectClassType = 0, Optional parent As Object = Nothing) As Integer
        ReadOnly Property UnitOperations As IICObjects
    End Interface

    Public Interface IICObjects
        Inherits IEnumerable
        ReadOnly Property Count As Integer
        Sub Add(obj As IICObject)
    End Interface

    Public Class ICObjects
        Implements IICObjects
        Private ReadOnly items As New List(Of IICObject)

        Friend Shared Function [Of](owner As Project, nodes As IEnumerable) As ICObjects
            Dim list As New ICObjects
            For Each node As XmlElement In nodes
                list.Add(New ICObject With {.Owner = owner, .Node = node})
            Next
            Return list
        End Function

        Public ReadOnly Property Count As Integer Implements IICObjects.Count
            Get
                Return items.Count
            End Get
        End Property

        Public Sub Add(obj As IICObject) Implements IICObjects.Add
            items.Add(obj)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return items.GetEnumerator()
        End Function
    End Class

    ' An object of the project: an element of the project file whose name is its class.
    Public Class ICObject
        Implements IICObject
        Friend Owner As Project
        Friend Node As XmlElement

        Public ReadOnly Property ObjectName As String Implements IICObject.ObjectName
            Get
                Return Node.GetAttribute("ObjectName")
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return Node.GetAttribute("Name")
            End Get
        End Property

        Public ReadOnly Property IsValid As Boolean
            Get
                Return Node IsNot Nothing
            End Get
        End Property

        ' Finds the object of that class and name below the parent (any name when it is ""); with
        ' no parent it opens the object itself. A failed open leaves the object as it was.
        Public Function Open(Optional name As String = "", Optional classType As icObjectClassType = 0, Optional parent As Object = Nothing) As Integer Implements IICObject.Open
            If parent Is Nothing Then Return If(IsValid, 1, 0)
            Dim scope As XmlElement = ScopeOf(parent)
            If scope Is Nothing Then Return 0
            For Each found As XmlElement In scope.GetElementsByTagName(ClassName(classType))
                If name = "" OrElse found.GetAttribute("ObjectName") = name Then
                    Owner = OwnerOf(parent)
                    Node = found
                    Return 1
                End If
            Next
            Return 0
        End Function

        Public Function Create(name As String, classType As icObjectClassType, parent As Object) As Integer
            Dim scope As XmlElement = ScopeOf(parent)
            If scope Is Nothing Then Return 0
            Owner = OwnerOf(parent)
            Node = CType(scope.AppendChild(scope.OwnerDocument.CreateElement(ClassName(classType))), XmlElement)
            Node.SetAttribute("ObjectName", name)
            Return 1
        End Function

        Public Sub Close()
            Node = Nothing
        End Sub

        ' Writes the project file, and so this object's slots and entries, back to disk.
        Public Sub Commit()
            Owner.Save()
        End Sub

        ' Reading gives the slot (an empty one when there is none); writing stores the value.
        Default Public Property Item(slotName As String) As Object
            Get
                Return New Slot(FindSlot(slotName))
            End Get
            Set(value As Object)
                SlotFor(slotName).SetAttribute("Value", CStr(value))
            End Set
        End Property

        Public Function ValueWithInheritance(slotName As String) As Slot
            Dim node As XmlElement = FindSlot(slotName)
            Return If(node Is Nothing, Nothing, New Slot(node))
        End Function

        ' The value given in those units.
        Public WriteOnly Property ValueWithConversion(slotName As String, units As String) As Object
            Set(value As Object)
                Dim slot As XmlElement = SlotFor(slotName)
                slot.SetAttribute("Value", CStr(value))
                slot.SetAttribute("Units", units)
            End Set
        End Property

        Public ReadOnly Property ProjectComponents As ICObjects
            Get
                Return ICObjects.Of(Owner, Node.SelectNodes("ProjectComponent|EMLComponent"))
            End Get
        End Property

        ' The streams connected to this component, in one direction or, with none given, both.
        Public Function ConnectedObjects(Optional connectionType As icTypeConnection = icTypeConnection.icConnectionStream, Optional direction As icDirection = 0) As ICObjects
            Dim streams As New ICObjects
            For Each link As XmlElement In Node.SelectNodes("Connection")
                If direction = 0 OrElse link.GetAttribute("Direction") = direction.ToString().Substring(2) Then
                    For Each stream As XmlElement In Owner.Doc.DocumentElement.ChildNodes.OfType(Of XmlElement)
                        If stream.Name.StartsWith("Stream") AndAlso stream.GetAttribute("ObjectName") = link.GetAttribute("Stream") Then
                            streams.Add(New ICObject With {.Owner = Owner, .Node = stream})
                        End If
                    Next
                End If
            Next
            Return streams
        End Function

        Public Function Relatives(relation As icTypeRelation, classType As icObjectClassType) As ICObjects
            Return ICObjects.Of(Owner, Node.GetElementsByTagName(ClassName(classType)))
        End Function

        Public ReadOnly Property Entries As ICObjects
            Get
                If Node Is Nothing Then Return New ICObjects
                Return ICObjects.Of(Owner, Node.SelectNodes("Entry"))
            End Get
        End Property

        Public Function Entry(name As String) As ICObject
            For Each found As ICObject In Entries
                If found.Name = name Then Return found
            Next
            Return Nothing
        End Function

        Public Function AddEntry(name As String) As Integer
            Dim added As XmlElement = Node.OwnerDocument.CreateElement("Entry")
            added.SetAttribute("Name", name)
            Node.AppendChild(added)
            Return 1
        End Function

        Public ReadOnly Property UnitOperations As IICObjects Implements IICObject.UnitOperations
            Get
                Return ICObjects.Of(Owner, Node.SelectNodes("UnitOperation"))
            End Get
        End Property

        Private Function FindSlot(slotName As String) As XmlElement
            If Node Is Nothing Then Return Nothing
            For Each slot As XmlElement In Node.SelectNodes("Slot")
                If slot.GetAttribute("Name") = slotName Then Return slot
            Next
            Return Nothing
        End Function

        Private Function SlotFor(slotName As String) As XmlElement
            Dim slot As XmlElement = FindSlot(slotName)
            If slot IsNot Nothing Then Return slot
            slot = CType(Node.AppendChild(Node.OwnerDocument.CreateElement("Slot")), XmlElement)
            slot.SetAttribute("Name", slotName)
            Return slot
        End Function

        Private Shared Function ClassName(classType As icObjectClassType) As String
            Return classType.ToString().Substring(7)
        End Function

        Private Shared Function ScopeOf(parent As Object) As XmlElement
            If TypeOf parent Is Project Then Return CType(parent, Project).Doc.DocumentElement
            If TypeOf parent Is SimCase Then Return CType(parent, SimCase).Node
            Return CType(parent, ICObject).Node
        End Function

        Private Shared Function OwnerOf(parent As Object) As Project
            If TypeOf parent Is Project Then Return CType(parent, Project)
            If TypeOf parent Is SimCase Then Return CType(parent, SimCase).Owner
            Return CType(parent, ICObject).Owner
        End Function
    End Class

    ' A slot: a Value (with Units) or a list of Items, as the project file holds it.
    Public Class Slot
        Private ReadOnly node As XmlElement

        Friend Sub New(slot As XmlElement)
            node = slot
        End Sub

        Public ReadOnly Property IsValid As Boolean
            Get
                Return node IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property IsList As Boolean
            Get
                Return IsValid AndAlso node.SelectNodes("Item").Count > 0
            End Get
        End Property

        Public ReadOnly Property IsNumeric As Boolean
            Get
                Return IsValid AndAlso Not IsList AndAlso Double.TryParse(node.GetAttribute("Value"), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, Nothing)
            End Get
        End Property

        Public ReadOnly Property IsText As Boolean
            Get
                Return IsValid AndAlso Not IsList AndAlso Not IsNumeric
            End Get
        End Property

        Public ReadOnly Property HasUnits As Boolean
            Get
                Return Units <> ""
            End Get
        End Property

        Public ReadOnly Property Units As String
            Get
                Return If(IsValid, node.GetAttribute("Units"), "")
            End Get
        End Property

        ' A number reads as Double, text as String, a list as its first item.
        Public ReadOnly Property Value As Object
            Get
                If Not IsValid Then Return Nothing
                If IsList Then Return CType(ValueAsArray, Array).GetValue(1)
                If IsNumeric Then Return Double.Parse(node.GetAttribute("Value"), Globalization.CultureInfo.InvariantCulture)
                Return node.GetAttribute("Value")
            End Get
        End Property

        ' The list's items, counted from 1.
        Public ReadOnly Property ValueAsArray As Object
            Get
                Dim items = node.SelectNodes("Item")
                Dim list As Array = Array.CreateInstance(GetType(Object), New Integer() {items.Count}, New Integer() {1})
                For i As Integer = 0 To items.Count - 1
                    list.SetValue(items(i).InnerText, i + 1)
                Next
                Return list
            End Get
        End Property

        ' No conversion is known: a slot gives its value in its own units only.
        Public Function ValueInUnits(units As String) As Object
            If String.Equals(units, Me.Units, StringComparison.OrdinalIgnoreCase) Then Return Value
            Return "<ERROR : No algorithm found to convert from " & Me.Units & " to " & units & ">"
        End Function
    End Class

End Namespace
