' Exposes a collection of FertigungsauftragMaterial wrappers through a COM interface by keeping
' the underlying collection in _realObject and forwarding adds, removals, counts and lookups to
' it. Add and AddWithKey unwrap each incoming wrapper to its inner object, while ItemByKey wraps
' the found inner object in a new wrapper on every call. The base class reaches the same
' collection through the GetRealEnumerator, GetRealItem and GetRealList overrides, so base
' indexing and enumeration see what Add and Remove changed.
Imports System.Runtime.InteropServices

<ProgId("brileVo.abaFAMaterialCol")> _
<ClassInterface(ClassInterfaceType.None)> _
<ComDefaultInterface(GetType(brileVo._abaFAMaterialCol))> _
<Guid("d5567b71-137e-4993-878a-42d89106afce")> _
Public Class FertigungsauftragMaterialCol
  Inherits Sagede.OfficeLine.Interop90.VBCollectionBase(Of FertigungsauftragMaterial, PPS.FertigungsauftragMaterial)
  Implements brileVo.abaFAMaterialCol


#Region "Fields"

  ''' <summary>
  ''' Every member reads this field; either constructor sets it, and GetRealList recreates it if it
  ''' is Nothing.
  ''' </summary>
  Private _realObject As belnetor.OfficeLine.Wawi.RENROZO.PPS.FertigungsauftragMaterialCol

#End Region


#Region "Constructor"
  Public Sub New()
    Me._realObject = New belnetor.OfficeLine.Wawi.RENROZO.PPS.FertigungsauftragMaterialCol
  End Sub

  Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.RENROZO.PPS.FertigungsauftragMaterialCol)
    Me._realObject = realObject
  End Sub
#End Region


  Public Function GetRealObject() As Wawi.RENROZO.PPS.FertigungsauftragMaterialCol
    Return Me._realObject
  End Function


  ''' <summary>
  ''' Shadows the base indexer so COM clients get the interface type; the lookup itself is left to
  ''' the base class.
  ''' </summary>
  Public Shadows ReadOnly Property Item(ByVal index As Integer) As brileVo.rendaTroMaterial Implements brileVo._abaFAMaterialCol.Item
    Get
      Return MyBase.Item(index)
    End Get
  End Property


  Public Sub Add(ByVal item As brileVo.rendaTroMaterial) Implements brileVo._abaFAMaterialCol.Add
    ' The cast requires a FertigungsauftragMaterial wrapper, so any other implementation of the
    ' interface throws InvalidCastException.
    Me._realObject.Add(DirectCast(item, FertigungsauftragMaterial).GetRealObject)
  End Sub

  Public Sub AddWithKey(ByVal Item As brileVo.rendaTroMaterial, ByVal key As String) Implements brileVo._abaFAMaterialCol.AddWithKey
    ' The key is stored on the inner item itself, so it travels with that object rather than being
    ' kept by this wrapper.
    DirectCast(Item, FertigungsauftragMaterial).GetRealObject.CollectionKey = key
    Me._realObject.Add(DirectCast(Item, FertigungsauftragMaterial).GetRealObject)
  End Sub

  Public ReadOnly Property Count() As Integer Implements brileVo._abaFAMaterialCol.Count
    Get
      Return Me._realObject.Count
    End Get
  End Property

  Public Function ItemByKey(ByVal key As Integer) As brileVo.rendaTroMaterial Implements brileVo._abaFAMaterialCol.ItemByKey
    ' Each call returns a fresh wrapper, so two calls with the same key give distinct objects
    ' around the same inner item.
    Return New FertigungsauftragMaterial(Me._realObject.Item(key))
  End Function

  Public Sub Remove(ByVal index As Integer) Implements brileVo._abaFAMaterialCol.Remove
    Me._realObject.RemoveAt(index)
  End Sub

  Protected Overrides ReadOnly Property GetRealEnumerator() As System.Collections.IEnumerator
    Get
      Return Me._realObject.GetEnumerator
    End Get
  End Property

  Protected Overrides ReadOnly Property GetRealItem(ByVal index As String) As belnetor.OfficeLine.Wawi.RENROZO.PPS.FertigungsauftragMaterial
    Get
      Sagede.Core.Tools.COMInteropHelper.HandleString(index)
      ' The string index is converted with CInt, so "3" selects position 3 and a non-numeric
      ' string throws.
      Return Me._realObject.Item(CInt(index))
    End Get
  End Property

  Protected Overrides ReadOnly Property GetRealList() As Collections.Generic.IList(Of Wawi.RENROZO.PPS.FertigungsauftragMaterial)
    Get
      If Me._realObject Is Nothing Then
        Me._realObject = New belnetor.OfficeLine.Wawi.RENROZO.PPS.FertigungsauftragMaterialCol()
      End If
      Return Me._realObject
    End Get
  End Property


End Class
