Imports System.Runtime.InteropServices

''' <summary>
''' Registers the stock-update wrapper for COM, with brileVo.LagerAktualisierenManager as its
''' default interface.
''' </summary>
<ProgId("brileVo.LagerAktualisierenManager")> _
<ClassInterface(ClassInterfaceType.None)> _
<ComDefaultInterface(GetType(brileVo.LagerAktualisierenManager))> _
<Guid("af87981e-ce8b-4d9b-bb04-718c4ab2ff5b")> _
Public Class LagerAktualisierenManager
  Implements brileVo.LagerAktualisierenManager

#Region "Fields"
  ''' <summary>
  ''' The wrapped manager behind every member; Initialize replaces it.
  ''' </summary>
  Private _realObject As belnetor.OfficeLine.Wawi.RENROZO.PPS.LagerAktualisierenManager
#End Region

#Region "Constructor"

  ''' <summary>
  ''' Used for COM creation; the manager built here has no Mandant until Initialize runs.
  ''' </summary>
  Public Sub New()
    Me._realObject = New belnetor.OfficeLine.Wawi.RENROZO.PPS.LagerAktualisierenManager
  End Sub

  ''' <summary>
  ''' Wraps an existing .NET manager as given.
  ''' </summary>
  Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.RENROZO.PPS.LagerAktualisierenManager)
    Me._realObject = realObject
  End Sub

#End Region

  Public Function GetRealObject() As Wawi.RENROZO.PPS.LagerAktualisierenManager
    Return Me._realObject
  End Function

  ''' <summary>
  ''' Each read wraps the current manager's Errors in a new Interop90 ErrorCollection.
  ''' </summary>
  Public ReadOnly Property Errors() As OLSysIInterop90.ErrorCollection Implements brileVo.LagerAktualisierenManager.Errors
    Get
      Return New Sagede.OfficeLine.Interop90.ErrorCollection(Me._realObject.Errors)
    End Get

  End Property

  Public Sub Initialize(ByVal Man As OLSysIInterop90.Mandant, ByVal Lagerkennung As String, ByVal AktuelleLeerung As Date) Implements brileVo.LagerAktualisierenManager.Initialize
    ' This runs before the constructor, so the Lagerkennung stored there is the value as
    ' HandleString leaves it.
    Sagede.Core.Tools.COMInteropHelper.HandleString(Lagerkennung)

    ' A DirectCast failure on Man throws before the old manager is replaced. Lagerkennung has only
    ' a getter, so the value given here stays fixed until the next Initialize, whereas
    ' AktuelleLeerung can still be changed through its property.
    Me._realObject = New belnetor.OfficeLine.Wawi.RENROZO.PPS.LagerAktualisierenManager(DirectCast(Man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, Lagerkennung, AktuelleLeerung)
  End Sub

  Public Sub Execute(ByVal artikelRueckmeldungen As brileVo.ArtikelRueckmeldungCol) Implements brileVo.LagerAktualisierenManager.Execute
    ' Only this assembly's ArtikelRueckmeldungCol wrapper passes the cast. Nothing fails on
    ' GetRealObject before Execute runs.
    Dim rueckmeldList As belnetor.OfficeLine.Wawi.RENROZO.PPS.ArtikelRueckmeldungCol = DirectCast(artikelRueckmeldungen, ArtikelRueckmeldungCol).GetRealObject
    ' The unwrapped .NET collection, not the COM wrapper, is what the manager receives.
    Me._realObject.Execute(rueckmeldList)
  End Sub

  ''' <summary>
  ''' The Short value is forwarded unchanged; this wrapper applies no range check.
  ''' </summary>
  Public Sub SetAbbuchungsArt(ByVal abbuchungsart As Short) Implements brileVo.LagerAktualisierenManager.SetAbbuchungsArt
    Me._realObject.SetAbbuchungsArt(abbuchungsart)
  End Sub

  ''' <summary>
  ''' Both accessors go straight to the wrapped manager, so a value set here is what Execute works
  ''' with.
  ''' </summary>
  Public Property AktuelleLeerung() As Date Implements brileVo.LagerAktualisierenManager.AktuelleLeerung
    Get
      Return Me._realObject.AktuelleLeerung
    End Get
    Set(ByVal Value As Date)
      Me._realObject.AktuelleLeerung = Value
    End Set
  End Property

  Public ReadOnly Property Lagerkennung() As String Implements brileVo.LagerAktualisierenManager.Lagerkennung
    Get
      Return Me._realObject.Lagerkennung
    End Get
  End Property

  ''' <summary>
  ''' Read-only here; only the wrapped manager sets this value.
  ''' </summary>
  Public ReadOnly Property LetzteLeerung() As Date Implements brileVo.LagerAktualisierenManager.LetzteLeerung
    Get
      Return Me._realObject.LetzteLeerung
    End Get
  End Property

End Class
