' Exposes the MDE positions of a document to COM as MdeBelegPosition wrappers over a belnetor
' MdePositionen. It inherits VBCollectionBase, and the three protected overrides at the end give
' that base class the inner enumerator, the keyed lookup and the list. The public members add,
' index, look up by key and remove positions directly on the inner collection. Items are wrapped
' anew on every read, so only inner positions are stored and the wrappers are never kept.
Imports belnetor.OfficeLine.Wawi.MDE, Sagede.OfficeLine.Interop90, Sagede.OfficeLine.Wawi.LagerEngine.Interop90
Imports Sagede.OfficeLine.Wawi.BelegEngine.Interop90.BelPosCollectionExtensions
Imports System.Linq
Imports System.Collections.Generic

''' <summary>
''' Eine Collection Klasse für All dISe MDE Positionen eines Beleges
''' </summary>
<System.Runtime.InteropServices.ProgId("belteBex.MdePositionen"), _
System.Runtime.InteropServices.ComDefaultInterface(GetType(belteBex._MdePositionen)), _
System.Runtime.InteropServices.Guid("d6ab1803-c4ee-4a7b-b3df-d2f051ed3da8"), _
System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
Public Class MdePositionen
    Inherits VBCollectionBase(Of MdeBelegPosition, belnetor.OfficeLine.Wawi.MDE.MdeBelegPosition)
    Implements belteBex.MdePositionen

#Region "Members"

    ''' <summary>
    ''' The inner position list. The public members and the overrides that feed VBCollectionBase all
    ''' read it.
    ''' </summary>
    Private _realObject As belnetor.OfficeLine.Wawi.MDE.MdePositionen

#End Region

#Region "Constructor"

    Public Sub New()

        MyBase.New()

        'Instanzieren Sie hier das Realobjekt
        _realObject = New belnetor.OfficeLine.Wawi.MDE.MdePositionen

    End Sub

    ''' <summary>
    ''' Wraps an existing inner list, so additions and removals made through this object act on that
    ''' same list.
    ''' </summary>
    Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.MDE.MdePositionen)

        MyBase.New()

        'Wird dieser Konstruktor aufgerufen, liegt das Realobjekt bereits 
        'instanziert vor!
        _realObject = realObject

    End Sub

#End Region

#Region "MustOverrides"

    Public Function GetRealObject() As belnetor.OfficeLine.Wawi.MDE.MdePositionen Implements belteBex.MdePositionen.GetRealObject

        'RealObjekt zurückgeben
        Return Me._realObject

    End Function

    ''' <summary>
    ''' Fügt der Positionscollection eine Position hinzu.
    ''' </summary>
    Public Sub Add(ByVal mdePos As belteBex.MdeBelegPosition) Implements belteBex.MdePositionen.Add
        ' Only the unwrapped inner position is added. mdePos must be the MdeBelegPosition interop
        ' class, or the DirectCast fails.
        _realObject.Add(DirectCast(mdePos, MdeBelegPosition).GetRealObject)
    End Sub

    Public Sub AddWithKey(ByVal mdePos As belteBex.MdeBelegPosition, ByVal key As String) Implements belteBex.MdePositionen.AddWithKey
        Sagede.Core.Tools.COMInteropHelper.HandleString(key)
        ' The key is written onto the position itself as CollectionKey before it is added, so the
        ' key travels with the position and replaces any key it had before.
        DirectCast(mdePos, MdeBelegPosition).GetRealObject.CollectionKey = key
        _realObject.Add(DirectCast(mdePos, MdeBelegPosition).GetRealObject)
    End Sub

    Public ReadOnly Property Item(ByVal Index As Integer) As belteBex.MdeBelegPosition Implements belteBex.MdePositionen.Item
        Get
            ' Returns Nothing when the inner indexer yields Nothing; otherwise it builds a new
            ' wrapper. Index range rules are those of the inner indexer.
            If Me._realObject(Index) Is Nothing Then
                Return Nothing
            Else
                Return New MdeBelegPosition(Me._realObject(Index))
            End If
        End Get
    End Property
    ''' <summary>
    ''' Liefert die Anzahl an Positionen in der Positionscollection
    ''' </summary>
    Public ReadOnly Property Count() As Integer Implements belteBex.MdePositionen.Count
        Get
            Return Me._realObject.Count
        End Get
    End Property
    ''' <summary>
    ''' Ermöglicht den Zugriff auf die Positionen Über einen Key
    ''' </summary>
    ''' <param name="key">Keyfeld</param>
    ''' <returns>Gibt eine Mde Position zurück</returns>
    Public Function oItemByKey(ByVal key As String) As belteBex.MdeBelegPosition Implements belteBex.MdePositionen.oItemByKey
        Sagede.Core.Tools.COMInteropHelper.HandleString(key)

        ' After HandleString, the same key is used for the Nothing check and for the lookup that
        ' gets wrapped.
        If Me._realObject(key) Is Nothing Then
            Return Nothing
        Else
            Return New MdeBelegPosition(Me._realObject(key))
        End If
    End Function
    ''' <summary>
    ''' Entfernt eine Position aus der Collection
    ''' </summary>
    ''' <param name="index">Index</param>
    Public Sub Remove(ByVal index As Integer) Implements belteBex.MdePositionen.Remove
        ' Looks the position up by index. When the inner indexer gives Nothing, nothing is removed
        ' and no error is raised.
        Dim pos As belnetor.OfficeLine.Wawi.MDE.MdeBelegPosition = Me._realObject(index)

        If pos IsNot Nothing Then
            removeHierarchie(pos)
        End If

    End Sub

    ''' <summary>
    ''' Removes a position and its whole parts list depth first: the children in Stueckliste go
    ''' first, then the position itself. For example, a set with two components removes both
    ''' components before the set. Every position reached, including each child, must have a Parent,
    ''' which is dereferenced without a check.
    ''' </summary>
    Private Sub removeHierarchie(mdepos As belnetor.OfficeLine.Wawi.MDE.MdeBelegPosition)
        If mdepos.Stueckliste IsNot Nothing Then
            For Each child As belnetor.OfficeLine.Wawi.MDE.MdeBelegPosition In mdepos.Stueckliste
                removeHierarchie(child)
            Next
        End If
        ' Matches by reference (Is), so only this exact instance is removed, never an equal copy.
        ' The loop ends right after Remove so that it does not continue over a collection that has
        ' just changed.
        For Each pos As belnetor.OfficeLine.Wawi.MDE.MdeBelegPosition In mdepos.Parent.MdePositionenAll
            If mdepos Is pos Then
                mdepos.Parent.MdePositionenAll.Remove(pos)
                Exit For
            End If
        Next
    End Sub
#End Region

#Region "IEnumerable"

    Public Function GetEnumerator1() As System.Collections.IEnumerator Implements belteBex.MdePositionen.GetEnumerator

        ' Named GetEnumerator1 while it implements the interface's GetEnumerator, because MyBase
        ' already has a GetEnumerator, which this method returns.
        Return MyBase.GetEnumerator

    End Function

    Protected Overrides ReadOnly Property GetRealEnumerator() As System.Collections.IEnumerator
        Get
            ' Gives the base class the inner list's own enumerator, which yields inner positions
            ' rather than wrappers.
            Return _realObject.GetEnumerator
        End Get
    End Property

    Protected Overrides ReadOnly Property GetRealItem(key As String) As MDE.MdeBelegPosition
        Get
            Sagede.Core.Tools.COMInteropHelper.HandleString(key)
            ' The key is passed through HandleString here too, so that keyed access through the
            ' base class matches oItemByKey.
            Return _realObject(key)
        End Get
    End Property

    Protected Overrides ReadOnly Property GetRealList() As IList(Of MDE.MdeBelegPosition)
        Get
            ' Returns the inner collection itself, not a copy, as the IList the base class works
            ' on.
            Return _realObject
        End Get
    End Property

#End Region

End Class
