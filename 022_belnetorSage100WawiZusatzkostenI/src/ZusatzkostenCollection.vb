' Exposes a collection of Zusatzkosten items to COM on top of VBCollectionBase from
' Sagede.OfficeLine.Interop90. Three overrides feed the base class: the entity collection's
' enumerator, an item looked up by key, and the entity collection itself as an IList. ItemByIndex,
' ItemByKey, RemoveByIndex and the enumerators are answered by the base class. Count, the
' footprint members, the dirty flag, Initialize, Clear, Dispose and RemoveByKey go straight to the
' wrapped NSEntit.ZusatzkostenCollection, so wrappers built around the same entity collection,
' such as oParentZusatzkostenCol on an item, show the same contents.
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports CoreITools = Sagede.Core.Tools
Imports OLInt = Sagede.OfficeLine.Interop90
Imports ZkInt = zalreTec
Imports NSEntit = belnetor.Sage100.Wawi.Zusatzkosten.Entities
Imports System.Runtime.InteropServices


''' <summary>
''' With ClassInterfaceType.None, _ZusatzkostenCol is the default interface COM sees for this Guid
''' and ProgId.
''' </summary>
<Guid("f33225a7-931b-4979-a775-7990701409be"), ClassInterface(ClassInterfaceType.None), ComDefaultInterface(GetType(ZkInt._ZusatzkostenCol)), ProgId("zalreTec.ZusatzkostenCol")> _
Public Class ZusatzkostenCollection
    Inherits OLInt.VBCollectionBase(Of ZusatzkostenItem, NSEntit.ZusatzkostenItem)
    Implements ZkInt.ZusatzkostenCol


#Region "Fields"

    ''' <summary>
    ''' Set only by the constructors; the parameterless one creates a new entity collection, and the
    ''' other stores whatever it is given, including Nothing.
    ''' </summary>
    Private _realObject As NSEntit.ZusatzkostenCollection

#End Region


#Region "Constructor"

    Public Sub New()
        _realObject = New NSEntit.ZusatzkostenCollection()
    End Sub

    Public Sub New(ByVal realObject As NSEntit.ZusatzkostenCollection)
        _realObject = realObject
    End Sub

#End Region


#Region "Public properties"

    Public Function GetRealObject() As NSEntit.ZusatzkostenCollection
        Return _realObject
    End Function

#End Region


#Region "zalreTec.ZusatzkostenCol Member"

    ''' <summary>
    ''' Count comes from the entity collection, while indexed access below is routed through the
    ''' base class.
    ''' </summary>
    Public ReadOnly Property Count As Integer Implements ZkInt.ZusatzkostenCol.Count
        Get
            Return Me._realObject.Count
        End Get
    End Property

    ''' <summary>
    ''' Indexed lookup is answered by the base class rather than by the entity collection.
    ''' </summary>
    Public ReadOnly Property ItemByIndex(ByVal lIndex As Integer) As ZkInt.ZusatzkostenItem Implements ZkInt.ZusatzkostenCol.ItemByIndex
        Get
            Return MyBase.Item(lIndex)
        End Get
    End Property

    ''' <summary>
    ''' The key goes through HandleString before the base-class lookup.
    ''' </summary>
    Public ReadOnly Property ItemByKey(ByVal sKey As String) As ZkInt.ZusatzkostenItem Implements ZkInt.ZusatzkostenCol.ItemByKey
        Get
            CoreITools.COMInteropHelper.HandleString(sKey)
            Return MyBase.Item(sKey)
        End Get
    End Property

    Public ReadOnly Property sFootprint As String Implements ZkInt.ZusatzkostenCol.sFootprint
        Get
            Return Me._realObject.Footprint
        End Get
    End Property

    Public Sub SetFootprint(ByVal oMan As OLSysIInterop90.Mandant, ByVal oBeleg As OLAbfIBeleg90.AbfBeleg) Implements ZkInt.ZusatzkostenCol.SetFootprint
        ' Both footprint members require the Mandant to be an Interop90.Mandant and the document
        ' to be a BelegEngine.Interop90.AbfBeleg; otherwise DirectCast throws before the entity
        ' collection is reached.
        Me._realObject.SetFootprint(DirectCast(oMan, OLInt.Mandant).GetRealObject, DirectCast(oBeleg, Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBeleg).GetRealObject)
    End Sub

    Public Function sGetFootprint(ByVal oMan As OLSysIInterop90.Mandant, ByVal oBeleg As OLAbfIBeleg90.AbfBeleg) As String Implements ZkInt.ZusatzkostenCol.sGetFootprint
        Return Me._realObject.GetFootprint(DirectCast(oMan, OLInt.Mandant).GetRealObject, DirectCast(oBeleg, Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBeleg).GetRealObject)
    End Function

    Public Property bDirty As Boolean Implements ZkInt.ZusatzkostenCol.bDirty
        Get
            Return Me._realObject.Dirty
        End Get
        Set(ByVal Value As Boolean)
            Me._realObject.Dirty = Value
        End Set
    End Property

    Public Sub Initialize() Implements ZkInt.ZusatzkostenCol.Initialize
        Me._realObject.Initialize()
    End Sub

    Public Sub Clear() Implements ZkInt.ZusatzkostenCol.Clear
        Me._realObject.Clear()
    End Sub

    Public Sub Dispose() Implements ZkInt.ZusatzkostenCol.Dispose
        Me._realObject.Dispose()
    End Sub

    ''' <summary>
    ''' Removal by index is delegated to the base class, whereas RemoveByKey below acts on the
    ''' entity collection directly.
    ''' </summary>
    Public Sub RemoveByIndex(ByVal lIndex As Integer) Implements ZkInt.ZusatzkostenCol.RemoveByIndex
        MyBase.RemoveAt(lIndex)
    End Sub

    Public Sub RemoveByKey(ByVal sKey As String) Implements ZkInt.ZusatzkostenCol.RemoveByKey
        CoreITools.COMInteropHelper.HandleString(sKey)
        Me._realObject.RemoveByKey(sKey)
    End Sub

    ''' <summary>
    ''' Shadows hides the base GetEnumerator. GetEnumerator, GetEnumerator1 and the explicit
    ''' IEnumerable implementation all end in MyBase.GetEnumerator, so For Each in .NET and
    ''' enumeration from COM walk the items the same way.
    ''' </summary>
    Public Shadows Function GetEnumerator() As IEnumerator Implements ZkInt.ZusatzkostenCol.GetEnumerator
        Return GetEnumerator1()
    End Function

    Public Shadows Function GetEnumerator1() As IEnumerator Implements ZkInt.ZusatzkostenCol.GetEnumerator1
        Return MyBase.GetEnumerator()
    End Function

    Private Function IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return Me.GetEnumerator1()
    End Function

#End Region


#Region "Overrides"

    ''' <summary>
    ''' These overrides connect the base class to the wrapped entities: the enumerator, keyed lookup
    ''' and list all come from _realObject.
    ''' </summary>
    Protected Overrides ReadOnly Property GetRealEnumerator As IEnumerator
        Get
            Return Me._realObject.GetEnumerator()
        End Get
    End Property

    Protected Overrides ReadOnly Property GetRealItem(ByVal key As String) As NSEntit.ZusatzkostenItem
        Get
            ' Keys reaching the entity collection through the base class are also passed to
            ' HandleString first.
            CoreITools.COMInteropHelper.HandleString(key)
            Return Me._realObject.Item(key)
        End Get
    End Property

    Protected Overrides ReadOnly Property GetRealList() As System.Collections.Generic.IList(Of NSEntit.ZusatzkostenItem)
        Get
            ' Nothing comes back only when the second constructor received Nothing; otherwise the
            ' entity collection itself serves as the list.
            If (Me._realObject Is Nothing) Then
                Return Nothing
            Else
                Return Me._realObject
            End If
        End Get
    End Property

#End Region

End Class
