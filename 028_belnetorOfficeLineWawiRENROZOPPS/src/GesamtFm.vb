' Exposes a wrapped GesamtFm object to COM clients, translating between the interop types used on
' the COM side and the inner objects they wrap. The wrapped object comes either from the
' realObject constructor or from Initialize; after the parameterless constructor, every other
' member dereferences _realObject and fails until Initialize has run. Prepare passes an unwrapped
' FaBeleg and a quantity to the wrapped object, Execute forwards its call, and lBatchId, oFaBeleg
' and the Rueckmeldung members read results back. Each read of oErrors, oFaBeleg or oRueckmeldung
' builds a new interop wrapper around the current inner value.
Imports System.Runtime.InteropServices

<ProgId("brileVo.GesamtFm")> _
<ClassInterface(ClassInterfaceType.None)> _
<ComDefaultInterface(GetType(brileVo._GesamtFm))> _
<Guid("08de7688-7ccd-476c-aeb1-e8daae0aabd6")> _
Public Class GesamtFm
  Implements brileVo.GesamtFm

#Region "Fields"
  Private _realObject As belnetor.Sage100.Integration.Pps.GesamtFm
#End Region

#Region "Constructor"
  ''' <summary>
  ''' Leaves _realObject as Nothing, so Initialize must be called before any other member is used.
  ''' </summary>
  Public Sub New()
  End Sub
  Public Sub New(ByVal realObject As belnetor.Sage100.Integration.Pps.GesamtFm)
    Me._realObject = realObject

  End Sub
#End Region

  Public Function GetRealObject() As belnetor.Sage100.Integration.Pps.GesamtFm
    Return Me._realObject
  End Function


  Public ReadOnly Property oErrors() As OLSysIInterop90.ErrorCollection Implements brileVo._GesamtFm.oErrors
    Get
      Return New Sagede.OfficeLine.Interop90.ErrorCollection(Me._realObject.Errors)
    End Get
  End Property

  Public Sub Initialize(ByVal Man As OLSysIInterop90.Mandant) Implements brileVo._GesamtFm.Initialize
    ' Creates a new wrapped object, so settings made through the properties before this call stay
    ' on the previous object and not on the new one.
    Me._realObject = New belnetor.Sage100.Integration.Pps.GesamtFm(DirectCast(Man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject)
  End Sub

  Public Sub Prepare(ByVal oFa As OLPpsIFa90.FaBeleg, ByVal cMengeLager As Decimal) Implements brileVo._GesamtFm.Prepare
    ' The cast requires the interop FaBeleg class; another implementation of the interface throws
    ' InvalidCastException.
    Me._realObject.Prepare(DirectCast(oFa, Sagede.OfficeLine.Pps.Fertigungsauftrag.Interop90.FaBeleg).GetRealObject, cMengeLager)
  End Sub

  Public Sub Execute() Implements brileVo._GesamtFm.Execute
    Me._realObject.Execute()
  End Sub

  Public ReadOnly Property lBatchId() As Integer Implements brileVo._GesamtFm.lBatchId
    Get
      Return Me._realObject.BatchId
    End Get
  End Property

  Public Property bMitUnterbaugruppenFertigmelden() As Boolean Implements brileVo._GesamtFm.bMitUnterbaugruppenFertigmelden
    Get
      Return Me._realObject.MitUnterbaugruppenFertigmelden
    End Get
    Set(ByVal value As Boolean)
      Me._realObject.MitUnterbaugruppenFertigmelden = value
    End Set
  End Property

  Public Property bMitFertigungsauftragBeenden() As Boolean Implements brileVo._GesamtFm.bMitFertigungsauftragBeenden
    Get
      Return Me._realObject.MitFertigungsauftragBeenden
    End Get
    Set(ByVal value As Boolean)
      Me._realObject.MitFertigungsauftragBeenden = value
    End Set
  End Property

  Public Property cIstMenge() As Decimal Implements brileVo._GesamtFm.cIstMenge
    Get
      Return Me._realObject.IstMenge
    End Get
    Set(ByVal value As Decimal)
      Me._realObject.IstMenge = value
    End Set
  End Property

  Public ReadOnly Property oFaBeleg() As OLPpsIFa90.FaBeleg Implements brileVo._GesamtFm.oFaBeleg
    Get
      Dim o As Sagede.OfficeLine.Pps.Fertigungsauftrag.Beleg = Me._realObject.FaBeleg
      ' Returning Nothing here keeps COM clients from receiving a wrapper around Nothing.
      If o Is Nothing Then
        Return Nothing
      Else
        Return New Sagede.OfficeLine.Pps.Fertigungsauftrag.Interop90.FaBeleg(o)
      End If
    End Get
  End Property

  Public ReadOnly Property lAnzahlRueckmeldungen() As Integer Implements brileVo._GesamtFm.lAnzahlRueckmeldungen
    Get
      Return Me._realObject.Rueckmeldungen.Count
    End Get
  End Property

  ''' <summary>
  ''' lIndex is one-based for COM callers: lIndex 1 reads element 0 and lIndex equal to
  ''' lAnzahlRueckmeldungen reads the last one, so valid values run from 1 to that count.
  ''' </summary>
  Public ReadOnly Property oRueckmeldung(ByVal lIndex As Integer) As OLPpsIRueck90.Rueckmeldung Implements brileVo._GesamtFm.oRueckmeldung
    Get
      Dim o As Sagede.OfficeLine.Pps.RueckmeldungEngine.Rueckmeldung = Me._realObject.Rueckmeldungen(lIndex - 1)
      If o Is Nothing Then
        Return Nothing
      Else
        Return New Sagede.OfficeLine.Pps.RueckmeldungEngine.Interop90.Rueckmeldung(o)
      End If
    End Get
  End Property

End Class
