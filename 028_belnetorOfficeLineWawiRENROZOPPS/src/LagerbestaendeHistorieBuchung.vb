Imports System.Runtime.InteropServices

''' <summary>
''' COM clients must use the ProgId LagerbestHistBuchung, which differs from the class name.
''' </summary>
<ProgId("brileVo.LagerbestHistBuchung")> _
<ClassInterface(ClassInterfaceType.None)> _
<ComDefaultInterface(GetType(brileVo._LagerbestHistBuchung))> _
<Guid("9d542b15-21d9-4139-94ac-8853415c59df")> _
Public Class LagerbestaendeHistorieBuchung
  Implements brileVo.LagerbestHistBuchung

#Region "Fields"
  ''' <summary>
  ''' The wrapped booking that every property reads; Initialize replaces it.
  ''' </summary>
  Private _realObject As belnetor.OfficeLine.Wawi.RENROZO.PPS.LagerbestaendeHistorieBuchung
#End Region

#Region "Constructors"

  ''' <summary>
  ''' Needed for COM creation; Initialize later replaces the booking built here.
  ''' </summary>
  Public Sub New()
    Me._realObject = New belnetor.OfficeLine.Wawi.RENROZO.PPS.LagerbestaendeHistorieBuchung
  End Sub

  Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.RENROZO.PPS.LagerbestaendeHistorieBuchung)
    Me._realObject = realObject
  End Sub

#End Region

  Public Function GetRealObject() As Wawi.RENROZO.PPS.LagerbestaendeHistorieBuchung
    Return Me._realObject
  End Function

  ''' <summary>
  ''' Reads the ID from the wrapped booking, so after Initialize it reflects the booking built
  ''' there.
  ''' </summary>
  Public ReadOnly Property BuchungsID() As Integer Implements brileVo._LagerbestHistBuchung.BuchungsID
    Get
      Return Me._realObject.BuchungsID
    End Get
  End Property


  ''' <summary>
  ''' Reads the booking for the article feedback.
  ''' </summary>
  Public Sub Initialize(ByVal BuchungsID As Integer, ByVal Modus As Short, ByVal Parent As brileVo.ArtikelRueckmeldung) Implements brileVo._LagerbestHistBuchung.Initialize
    ' Inside this method, BuchungsID refers to the parameter, not the property. CType accepts only
    ' this assembly's ArtikelRueckmeldung wrapper; its real object is passed on together with
    ' BuchungsID and Modus, unchanged.
    Me._realObject = New belnetor.OfficeLine.Wawi.RENROZO.PPS.LagerbestaendeHistorieBuchung(BuchungsID, Modus, CType(Parent, ArtikelRueckmeldung).GetRealObject)
  End Sub

  ''' <summary>
  ''' MengeBasis and MengeLager are returned exactly as the wrapped booking holds them; this wrapper
  ''' does no rounding or unit conversion.
  ''' </summary>
  Public ReadOnly Property MengeBasis() As Decimal Implements brileVo._LagerbestHistBuchung.MengeBasis
    Get
      Return Me._realObject.MengeBasis
    End Get

  End Property

  Public ReadOnly Property MengeLager() As Decimal Implements brileVo._LagerbestHistBuchung.MengeLager
    Get
      Return Me._realObject.MengeLager
    End Get

  End Property

  Public ReadOnly Property Parent() As brileVo.ArtikelRueckmeldung Implements brileVo._LagerbestHistBuchung.Parent
    Get
      ' Always returns a new wrapper and never Nothing, even when the underlying Parent is
      ' Nothing.
      Return New ArtikelRueckmeldung(Me._realObject.Parent)
    End Get
  End Property

  Public ReadOnly Property Chargen() As OLAbfILager90.ChargenEintraege Implements brileVo._LagerbestHistBuchung.Chargen
    Get
      ' Every read builds a new collection wrapper over the underlying Chargen; Seriennummern
      ' works the same way.
      Return New Sagede.OfficeLine.Wawi.LagerEngine.Interop90.ChargenEintragCollection(Me._realObject.Chargen)
    End Get
  End Property

  ''' <summary>
  ''' Like Chargen, this builds a new collection wrapper on every read, so two reads do not return
  ''' the same COM object.
  ''' </summary>
  Public ReadOnly Property Seriennummern() As OLAbfILager90.SeriennummernEintraege Implements brileVo._LagerbestHistBuchung.Seriennummern
    Get
      Return New Sagede.OfficeLine.Wawi.LagerEngine.Interop90.SeriennummernEintragCollection(Me._realObject.Seriennummern)
    End Get
  End Property

End Class
