Imports System.Runtime.InteropServices

Namespace Afw.Interop.ABBObjectAutomationInterfaces
''' <summary>
''' The GUID and TypeIdentifier let the runtime treat this as the same interface as any other
''' declaration with that GUID. The GUID must stay exactly as the COM server registers it.
''' </summary>
<System.Runtime.InteropServices.ComImportAttribute(), System.Runtime.InteropServices.GuidAttribute("FB05F796-9E53-11D3-8E1E-0008C7A933F2"), System.Runtime.InteropServices.TypeIdentifierAttribute()> _
Public Interface IABBObjectType
	<System.Runtime.InteropServices.DispIdAttribute(1)> ReadOnly Property Name() As <System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)> String
End Interface

''' <summary>
''' Inheriting IEnumerable lets callers walk the collection with For Each, as well as with Count and
''' Item.
''' </summary>
<System.Runtime.InteropServices.ComImportAttribute(), System.Runtime.InteropServices.GuidAttribute("FB05F791-9E53-11D3-8E1E-0008C7A933F2"), System.Runtime.InteropServices.TypeIdentifierAttribute()> _
Public Interface IABBObjects
	Inherits System.Collections.IEnumerable
	''' <summary>
	''' DispId 0 is the COM default member, which makes this the indexer that objects(i) resolves
	''' to.
	''' </summary>
	<System.Runtime.InteropServices.DispIdAttribute(0)> Default ReadOnly Property Item(<System.Runtime.InteropServices.InAttribute()> ByVal index As Integer) As <System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)> IABBObject
	''' <summary>
	''' Count and the default Item together support index loops. Which index the first element has
	''' is set by the server, so no base is implied here.
	''' </summary>
	<System.Runtime.InteropServices.DispIdAttribute(1)> ReadOnly Property Count() As Integer
End Interface

''' <summary>
''' This GUID is repeated on ABBStructureCursor below, so both declarations name one COM interface.
''' </summary>
<System.Runtime.InteropServices.ComImportAttribute(), System.Runtime.InteropServices.TypeIdentifierAttribute(), System.Runtime.InteropServices.GuidAttribute("FB05F7A0-9E53-11D3-8E1E-0008C7A933F2")> _
Public Interface IABBStructureCursor
	''' <summary>
	''' Struct marshals each Object as a VARIANT. Omitting structure passes Nothing, which arrives
	''' as an empty VARIANT.
	''' </summary>
	<System.Runtime.InteropServices.DispIdAttribute(1)> Sub SetCursor(<System.Runtime.InteropServices.InAttribute(), System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Struct)> ByVal src As Object, <System.Runtime.InteropServices.InAttribute(), System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Struct)> Optional ByVal [structure] As Object = Nothing)
	''' <summary>
	''' The returned object is marshaled as a COM interface pointer and surfaces as IABBObject,
	''' whose own GUID is declared further down.
	''' </summary>
	<System.Runtime.InteropServices.DispIdAttribute(8)> ReadOnly Property [Object]() As <System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)> IABBObject
	''' <summary>
	''' These DispIds are not sequential and must match the server's. Renumbering them to close the
	''' gaps breaks late-bound calls.
	''' </summary>
	<System.Runtime.InteropServices.DispIdAttribute(26)> Sub MarkSubtree()
	''' <summary>
	''' A Boolean return in a COM interop interface is marshaled as VARIANT_BOOL by default, not as
	''' a four-byte BOOL.
	''' </summary>
	<System.Runtime.InteropServices.DispIdAttribute(27)> Function CursorNext() As Boolean
End Interface

''' <summary>
''' ABBSystem below reuses this GUID, so a reference of either type reaches the same server object.
''' </summary>
<System.Runtime.InteropServices.ComImportAttribute(), System.Runtime.InteropServices.TypeIdentifierAttribute(), System.Runtime.InteropServices.GuidAttribute("65F69364-9DF0-11D3-934B-0000E85C16E8")> _
Public Interface IABBSystem
	''' <summary>
	''' Objects is a parameterized property, so VB callers can write sys.Objects() or pass a source.
	''' The optional argument follows the same empty-VARIANT rule as SetCursor.
	''' </summary>
	<System.Runtime.InteropServices.DispIdAttribute(6)> ReadOnly Property Objects(<System.Runtime.InteropServices.InAttribute(), System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Struct)> Optional ByVal src As Object = Nothing) As <System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)> IABBObjects
	''' <summary>
	''' This is the route to aspects: pick a category from this collection, then read its Aspects.
	''' </summary>
	<System.Runtime.InteropServices.DispIdAttribute(10)> ReadOnly Property AspectCategories() As <System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)> IABBAspectCategories
	''' <summary>
	''' The cursor is handed out by the system object, so reaching structure traversal first needs
	''' an ABBSystem.
	''' </summary>
	<System.Runtime.InteropServices.DispIdAttribute(19)> ReadOnly Property StructureCursor() As <System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)> IABBStructureCursor
End Interface

''' <summary>
''' ABBSystem declares no members of its own. Everything comes through IABBSystem, and since the
''' GUIDs match, a cast between the two needs no new QueryInterface target.
''' </summary>
<System.Runtime.InteropServices.ComImportAttribute(), System.Runtime.InteropServices.GuidAttribute("65F69364-9DF0-11D3-934B-0000E85C16E8"), System.Runtime.InteropServices.TypeIdentifierAttribute()> _
Public Interface ABBSystem
	Inherits IABBSystem
End Interface

''' <summary>
''' This follows the same class-name-over-interface pattern as ABBSystem, sharing IABBObjects' GUID.
''' </summary>
<System.Runtime.InteropServices.ComImportAttribute(), System.Runtime.InteropServices.GuidAttribute("FB05F791-9E53-11D3-8E1E-0008C7A933F2"), System.Runtime.InteropServices.TypeIdentifierAttribute()> _
Public Interface ABBObjects
	Inherits IABBObjects
End Interface

''' <summary>
''' This is the same pattern again. It adds nothing to IABBStructureCursor and keeps its GUID.
''' </summary>
<System.Runtime.InteropServices.ComImportAttribute(), System.Runtime.InteropServices.GuidAttribute("FB05F7A0-9E53-11D3-8E1E-0008C7A933F2"), System.Runtime.InteropServices.TypeIdentifierAttribute()> _
Public Interface ABBStructureCursor
	Inherits IABBStructureCursor
End Interface

' The GUIDs from here on are this project's own; the server's are not known for these types.
<System.Runtime.InteropServices.ComImportAttribute(), System.Runtime.InteropServices.GuidAttribute("36D808FB-9E18-49CA-A5AF-8759EBB8F4C4"), System.Runtime.InteropServices.TypeIdentifierAttribute()> _
Public Interface IABBObject
	''' <summary>
	''' DispIds are scoped per interface, so DispId 1 here does not clash with Name on
	''' IABBObjectType.
	''' </summary>
	<System.Runtime.InteropServices.DispIdAttribute(1)> ReadOnly Property Name() As <System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)> String
	''' <summary>
	''' ObjectType returns another COM interface rather than a string, so reading the type name
	''' takes a second late-bound call.
	''' </summary>
	<System.Runtime.InteropServices.DispIdAttribute(2)> ReadOnly Property ObjectType() As <System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)> IABBObjectType
	''' <summary>
	''' The id arrives as a BSTR and is exposed as a String; its format is whatever the server
	''' produces.
	''' </summary>
	<System.Runtime.InteropServices.DispIdAttribute(3)> ReadOnly Property id() As <System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)> String
End Interface

<System.Runtime.InteropServices.ComImportAttribute(), System.Runtime.InteropServices.GuidAttribute("3CBC7289-44FD-49F9-9769-8BD1DC235F85"), System.Runtime.InteropServices.TypeIdentifierAttribute()> _
Public Interface IABBAspectCategories
	''' <summary>
	''' The id is marshaled as a VARIANT, so a string, a number or another object can be passed, and
	''' the server decides how it is matched.
	''' </summary>
	<System.Runtime.InteropServices.DispIdAttribute(0)> Default ReadOnly Property Item(<System.Runtime.InteropServices.InAttribute(), System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Struct)> ByVal id As Object) As <System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)> IABBAspectCategory
End Interface

<System.Runtime.InteropServices.ComImportAttribute(), System.Runtime.InteropServices.GuidAttribute("7A34879A-326D-4544-A291-8EFAA5CBA9AF"), System.Runtime.InteropServices.TypeIdentifierAttribute()> _
Public Interface IABBAspectCategory
	''' <summary>
	''' Aspects returns the ABBAspects interface directly, not an I-prefixed base, unlike the other
	''' collections in this file.
	''' </summary>
	<System.Runtime.InteropServices.DispIdAttribute(1)> ReadOnly Property Aspects() As <System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)> ABBAspects
End Interface

<System.Runtime.InteropServices.ComImportAttribute(), System.Runtime.InteropServices.GuidAttribute("21A8BDE3-72E1-43EC-A1B4-13112C384CE3"), System.Runtime.InteropServices.TypeIdentifierAttribute()> _
Public Interface ABBAspects
	''' <summary>
	''' Calling this changes what the aspects collection includes, so it should run before Count is
	''' read.
	''' </summary>
	<System.Runtime.InteropServices.DispIdAttribute(1)> Sub IncludeInheritedAspects(<System.Runtime.InteropServices.InAttribute()> ByVal include As Boolean)
	''' <summary>
	''' Count is at DispId 2, after IncludeInheritedAspects at DispId 1; both numbers are fixed by
	''' the server.
	''' </summary>
	<System.Runtime.InteropServices.DispIdAttribute(2)> ReadOnly Property Count() As Integer
End Interface

''' <summary>
''' ABBSystems is the top of the chain. DefaultSystem gives an ABBSystem, which leads to objects,
''' aspect categories and the structure cursor.
''' </summary>
<System.Runtime.InteropServices.ComImportAttribute(), System.Runtime.InteropServices.GuidAttribute("10B73630-9C31-4D88-9261-669F937ED593"), System.Runtime.InteropServices.TypeIdentifierAttribute()> _
Public Interface ABBSystems
	''' <summary>
	''' The result is typed as ABBSystem, so callers see IABBSystem's members through inheritance.
	''' </summary>
	<System.Runtime.InteropServices.DispIdAttribute(1)> ReadOnly Property DefaultSystem() As <System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)> ABBSystem
End Interface
End Namespace
