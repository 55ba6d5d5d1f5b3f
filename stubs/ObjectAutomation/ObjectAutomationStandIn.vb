' Stand-in for the object automation server that doCompare (src/Snapshot/MainWindow.vb) creates by
' CLSID. The real server is a whole host system that is not rebuilt here: this class serves a small
' system read from system.xml beside this DLL. Register it on Windows with regasm /codebase.

<System.Runtime.InteropServices.ComVisible(True), System.Runtime.InteropServices.Guid("e0e1031c-427d-4991-8201-ed978c2d4780")>
Public Class ObjectAutomationStandIn
    Implements ABBSystems

    Private ReadOnly servedSystem As New StandInSystem(XElement.Load(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(GetType(ObjectAutomationStandIn).Assembly.Location), "system.xml")))

    Public ReadOnly Property DefaultSystem As ABBSystem Implements ABBSystems.DefaultSystem
        Get
            Return servedSystem
        End Get
    End Property
End Class

Friend Class StandInSystem
    Implements ABBSystem, IABBAspectCategories

    Private ReadOnly root As XElement

    Public Sub New(ByVal root As XElement)
        Me.root = root
    End Sub

    Public ReadOnly Property Objects(Optional ByVal src As Object = Nothing) As IABBObjects Implements IABBSystem.Objects
        Get
            Return New StandInObjects(root.<objects>.<object>.ToList())
        End Get
    End Property

    Public ReadOnly Property AspectCategories As IABBAspectCategories Implements IABBSystem.AspectCategories
        Get
            Return Me
        End Get
    End Property

    Public ReadOnly Property StructureCursor As IABBStructureCursor Implements IABBSystem.StructureCursor
        Get
            Return New StandInCursor(root)
        End Get
    End Property

    ''' <summary>
    ''' The category with this id, in any structure.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal id As Object) As IABBAspectCategory Implements IABBAspectCategories.Item
        Get
            Return New StandInAspects(root.<structure>...<object>.First(Function(o) o.@id = CStr(id)))
        End Get
    End Property
End Class

''' <summary>
''' A category's aspects; own ones are marked inherited="false".
''' </summary>
Friend Class StandInAspects
    Implements IABBAspectCategory, ABBAspects

    Private ReadOnly category As XElement
    Private includeInherited As Boolean

    Public Sub New(ByVal category As XElement)
        Me.category = category
    End Sub

    Public ReadOnly Property Aspects As ABBAspects Implements IABBAspectCategory.Aspects
        Get
            Return Me
        End Get
    End Property

    Public Sub IncludeInheritedAspects(ByVal include As Boolean) Implements ABBAspects.IncludeInheritedAspects
        includeInherited = include
    End Sub

    Public ReadOnly Property Count As Integer Implements ABBAspects.Count
        Get
            Return category.<aspect>.Count(Function(a) includeInherited OrElse a.@inherited = "false")
        End Get
    End Property
End Class

Friend Class StandInObjects
    Implements ABBObjects

    Private ReadOnly items As List(Of XElement)

    Public Sub New(ByVal items As List(Of XElement))
        Me.items = items
    End Sub

    Default Public ReadOnly Property Item(ByVal index As Integer) As IABBObject Implements IABBObjects.Item
        Get
            Return New StandInObject(items(index))
        End Get
    End Property

    Public ReadOnly Property Count As Integer Implements IABBObjects.Count
        Get
            Return items.Count
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return items.Select(Function(o) New StandInObject(o)).GetEnumerator()
    End Function
End Class

''' <summary>
''' Walks a structure depth first. Past the end its Object is one whose Name is "".
''' </summary>
Friend Class StandInCursor
    Implements ABBStructureCursor

    Private ReadOnly root As XElement
    Private walk As List(Of XElement)
    Private position As Integer

    Public Sub New(ByVal root As XElement)
        Me.root = root
    End Sub

    Public Sub SetCursor(ByVal src As Object, Optional ByVal [structure] As Object = Nothing) Implements IABBStructureCursor.SetCursor
        walk = root.<structure>.First(Function(s) s.@name = CStr([structure])).Descendants("object").ToList()
        position = walk.IndexOf(walk.First(Function(o) o.@name = CStr(src)))
    End Sub

    Public ReadOnly Property [Object] As IABBObject Implements IABBStructureCursor.Object
        Get
            Return New StandInObject(If(position < walk.Count, walk(position), <object name="" id="" type=""/>))
        End Get
    End Property

    Public Sub MarkSubtree() Implements IABBStructureCursor.MarkSubtree
        walk = walk(position).DescendantsAndSelf("object").ToList()
        position = 0
    End Sub

    Public Function CursorNext() As Boolean Implements IABBStructureCursor.CursorNext
        position = position + 1
        Return position < walk.Count
    End Function
End Class

Friend Class StandInObject
    Implements IABBObject, IABBObjectType

    Private ReadOnly element As XElement

    Public Sub New(ByVal element As XElement)
        Me.element = element
    End Sub

    Public ReadOnly Property Name As String Implements IABBObject.Name
        Get
            Return element.@name
        End Get
    End Property

    Public ReadOnly Property id As String Implements IABBObject.id
        Get
            Return element.@id
        End Get
    End Property

    Public ReadOnly Property ObjectType As IABBObjectType Implements IABBObject.ObjectType
        Get
            Return Me
        End Get
    End Property

    Private ReadOnly Property TypeName As String Implements IABBObjectType.Name
        Get
            Return element.@type
        End Get
    End Property
End Class
