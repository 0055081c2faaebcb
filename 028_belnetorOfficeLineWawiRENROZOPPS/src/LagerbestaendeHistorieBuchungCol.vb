' Exposes a collection of LagerbestaendeHistorieBuchung wrappers to COM clients, forwarding adds,
' removals, counts, key lookups and the two total-quantity functions to the underlying collection
' held in _realObject. Incoming wrappers are unwrapped before storage, and ItemByKey wraps the
' found inner item anew on every call. The base class reaches the same collection through the
' GetRealEnumerator, GetRealItem and GetRealList overrides. The three GetEnumerator methods all
' end in the one base-class enumerator.
Imports System.Runtime.InteropServices

<ProgId("brileVo.LagerbestHistBuchungCol")> _
<ClassInterface(ClassInterfaceType.None)> _
<ComDefaultInterface(GetType(brileVo.LagerbestHistBuchungCol))> _
<Guid("bf951643-182e-492d-85ab-2c0e8d6a6323")> _
Public Class LagerbestaendeHistorieBuchungCol
  Inherits Sagede.OfficeLine.Interop90.VBCollectionBase(Of LagerbestaendeHistorieBuchung, PPS.LagerbestaendeHistorieBuchung)
  Implements brileVo.LagerbestHistBuchungCol


#Region "Fields"

  Private _realObject As belnetor.OfficeLine.Wawi.RENROZO.PPS.LagerbestaendeHistorieBuchungCol


#End Region

#Region "Constructor"

  Public Sub New()
    Me._realObject = New belnetor.OfficeLine.Wawi.RENROZO.PPS.LagerbestaendeHistorieBuchungCol()
  End Sub

  Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.RENROZO.PPS.LagerbestaendeHistorieBuchungCol)
    Me._realObject = realObject
  End Sub

#End Region

  ''' <summary>
  ''' GetEnumerator and the private IEnumerable implementation both call this method, so every
  ''' enumeration path yields the base-class enumerator.
  ''' </summary>
  Public Function GetEnumerator1() As System.Collections.IEnumerator
    Return MyBase.GetEnumerator
  End Function

  ''' <summary>
  ''' Being private, this is reachable only through IEnumerable, for example a For Each over the
  ''' object cast to IEnumerable.
  ''' </summary>
  Private Function GetEnumerator2() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
    Return Me.GetEnumerator1
  End Function

  Public Function GetEnumerator() As System.Collections.IEnumerator
    Return Me.GetEnumerator1
  End Function

  ''' <summary>
  ''' Shadows the base indexer so COM clients get the interface type; the lookup itself is left to
  ''' the base class.
  ''' </summary>
  Public Shadows ReadOnly Property Item(ByVal index As Integer) As brileVo.LagerbestHistBuchung Implements brileVo.LagerbestHistBuchungCol.Item
    Get
      Return MyBase.Item(index)
    End Get
  End Property

  Public Function GetRealObject() As Wawi.RENROZO.PPS.LagerbestaendeHistorieBuchungCol
    Return Me._realObject
  End Function

  Public Sub Add(ByVal item As brileVo.LagerbestHistBuchung) Implements brileVo.LagerbestHistBuchungCol.Add
    ' The cast requires a LagerbestaendeHistorieBuchung wrapper, so any other implementation of
    ' the interface throws InvalidCastException.
    Me._realObject.Add(DirectCast(item, LagerbestaendeHistorieBuchung).GetRealObject)
  End Sub

  Public Sub AddWithKey(ByVal item As brileVo.LagerbestHistBuchung, ByVal key As String) Implements brileVo.LagerbestHistBuchungCol.AddWithKey
    ' The key is written onto the inner item itself before the add, so it travels with that object
    ' rather than being kept by this wrapper.
    DirectCast(item, LagerbestaendeHistorieBuchung).GetRealObject.CollectionKey = key
    Me._realObject.Add(DirectCast(item, LagerbestaendeHistorieBuchung).GetRealObject)
  End Sub

  Public ReadOnly Property Count() As Integer Implements brileVo.LagerbestHistBuchungCol.Count
    Get
      Return Me._realObject.Count
    End Get

  End Property

  Public Function ItemByKey(ByVal key As String) As brileVo.LagerbestHistBuchung Implements brileVo.LagerbestHistBuchungCol.ItemByKey
    ' Unlike the position-based Item, this passes the string key to the underlying collection's
    ' own indexer and wraps the result in a new wrapper on every call.
    Return New LagerbestaendeHistorieBuchung(Me._realObject.Item(key))
  End Function

  Public Sub Remove(ByVal index As Integer) Implements brileVo.LagerbestHistBuchungCol.Remove
    Me._realObject.RemoveAt(index)
  End Sub

  Public Function GesamtmengeLager() As Decimal Implements brileVo.LagerbestHistBuchungCol.GesamtmengeLager
    ' Both totals are computed by the underlying collection; this wrapper passes them through with
    ' no conversion between the two quantities.
    Return Me._realObject.GesamtmengeLager
  End Function

  Public Function GesamtmengeBasis() As Decimal Implements brileVo.LagerbestHistBuchungCol.GesamtmengeBasis
    Return Me._realObject.GesamtmengeBasis
  End Function


  Protected Overrides ReadOnly Property GetRealEnumerator() As System.Collections.IEnumerator
    Get
      Return Me._realObject.GetEnumerator
    End Get
  End Property

  Protected Overrides ReadOnly Property GetRealItem(ByVal index As String) As belnetor.OfficeLine.Wawi.RENROZO.PPS.LagerbestaendeHistorieBuchung
    Get
      Sagede.Core.Tools.COMInteropHelper.HandleString(index)
      ' CInt turns the string into a position, so "2" selects position 2 and a non-numeric string
      ' throws.
      Return Me._realObject.Item(CInt(index))
    End Get
  End Property

  Protected Overrides ReadOnly Property GetRealList() As System.Collections.Generic.IList(Of Wawi.RENROZO.PPS.LagerbestaendeHistorieBuchung)
    Get
      ' Recreates an empty collection so the base class never receives Nothing; from then on the
      ' wrapper and the base share this new instance.
      If Me._realObject Is Nothing Then
        Me._realObject = New belnetor.OfficeLine.Wawi.RENROZO.PPS.LagerbestaendeHistorieBuchungCol()
      End If
      Return Me._realObject
    End Get
  End Property
End Class
