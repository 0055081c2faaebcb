Imports System.Runtime.InteropServices

''' <summary>
''' Registers the retrograde wrapper for COM. Its members implement brileVo.GesamtFmRetrograd, while
''' _GesamtFmRetrograd is named as the default interface.
''' </summary>
<ProgId("brileVo.GesamtFmRetrograd")> _
<ClassInterface(ClassInterfaceType.None)> _
<ComDefaultInterface(GetType(brileVo._GesamtFmRetrograd))> _
<Guid("d3b8c3f6-24ae-4d37-8b0f-c32e26e81072")> _
Public Class GesamtFmRetrograd
  Implements brileVo.GesamtFmRetrograd


#Region "Fields"
  ''' <summary>
  ''' The wrapped object that every member calls; Initialize swaps it for one bound to a Mandant.
  ''' </summary>
  Private _realObject As belnetor.OfficeLine.Wawi.RENROZO.PPS.GesamtFmRetrograd
#End Region

#Region "Constructor"

  ''' <summary>
  ''' Required for COM creation by ProgId. The instance made here is replaced by Initialize.
  ''' </summary>
  Public Sub New()
    Me._realObject = New belnetor.OfficeLine.Wawi.RENROZO.PPS.GesamtFmRetrograd
  End Sub

  Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.RENROZO.PPS.GesamtFmRetrograd)
    Me._realObject = realObject
  End Sub

#End Region

  Public Function GetRealObject() As Wawi.RENROZO.PPS.GesamtFmRetrograd
    Return Me._realObject
  End Function

  ''' <summary>
  ''' Returns a fresh ErrorCollection wrapper on each read, built over whichever object Initialize
  ''' last set.
  ''' </summary>
  Public ReadOnly Property Errors() As OLSysIInterop90.ErrorCollection Implements brileVo.GesamtFmRetrograd.Errors
    Get
      Return New Sagede.OfficeLine.Interop90.ErrorCollection(Me._realObject.Errors)
    End Get
  End Property

  ''' <summary>
  ''' Man must be the Interop90 Mandant wrapper, or DirectCast throws InvalidCastException. Its real
  ''' Mandant goes to the new object, which replaces the previous one and its errors.
  ''' </summary>
  Public Sub Initialize(ByVal Man As OLSysIInterop90.Mandant) Implements brileVo.GesamtFmRetrograd.Initialize
    Me._realObject = New Wawi.RENROZO.PPS.GesamtFmRetrograd(DirectCast(Man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject)
  End Sub
  ''' <summary>
  ''' Both IDs are passed through unchanged. This wrapper does not check their order or range.
  ''' </summary>
  Public Sub ProcessGesamtFertigMeldung(ByVal faBelIdFrom As Integer, ByVal faBelIdTo As Integer) Implements brileVo.GesamtFmRetrograd.ProcessGesamtFertigMeldung
    Me._realObject.ProcessGesamtFertigMeldung(faBelIdFrom, faBelIdTo)
  End Sub

  ''' <summary>
  ''' Forwards the order ID and the subassembly flag without any check or conversion.
  ''' </summary>
  Public Sub ValidateGesamtMA(ByVal faBelId As Integer, ByVal mitUnterbaugruppen As Boolean) Implements brileVo.GesamtFmRetrograd.ValidateGesamtMA
    Me._realObject.ValidateGesamtMA(faBelId, mitUnterbaugruppen)
  End Sub

  Public Sub ProcessGesamtFM(ByVal faBelID As Integer, ByVal mitUnterbaugruppen As Boolean, ByVal faBeenden As Boolean) Implements brileVo.GesamtFmRetrograd.ProcessGesamtFM
    ' COM interfaces cannot overload, so the two ProcessGesamtFertigMeldung overloads are
    ' exposed as ProcessGesamtFertigMeldung (range of FaBelIDs) and ProcessGesamtFM (one order).
    Me._realObject.ProcessGesamtFertigMeldung(faBelID, mitUnterbaugruppen, faBeenden)
  End Sub
End Class
