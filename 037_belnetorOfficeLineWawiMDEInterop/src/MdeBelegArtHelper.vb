' Exposes a .NET helper to COM clients under a fixed ProgID and GUID by forwarding calls to a
' wrapped instance of the helper. That instance is created by the parameterless constructor, which
' is the one COM activation uses, or handed in by .NET code. COM callers can read only the
' stock-booking effect, because the old initialization entry point always fails.
Imports System.Runtime.InteropServices
Imports Sagede.OfficeLine.Interop90
Imports belteBex

<System.Runtime.InteropServices.ProgId("belteBex.MdeBelegArtHelper")> _
<System.Runtime.InteropServices.ComDefaultInterface(GetType(belteBex._MdeBelegArtHelper))> _
<System.Runtime.InteropServices.Guid("31684164-8a73-4dc3-b472-a98011c67c48")> _
<System.Runtime.InteropServices.ClassInterface(ClassInterfaceType.None)> _
Public Class MdeBelegArtHelper
  Implements belteBex.MdeBelegArtHelper

  ''' <summary>
  ''' GetRealObject returns this wrapped object, so .NET code can reach helper members that this
  ''' class does not expose.
  ''' </summary>
  Private _realObject As belnetor.OfficeLine.Wawi.MDE.MdeBelegArtHelper

  Public Sub New()
    _realObject = New belnetor.OfficeLine.Wawi.MDE.MdeBelegArtHelper
  End Sub

  Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.MDE.MdeBelegArtHelper)
    _realObject = realObject
  End Sub

  Public Function GetRealObject() As belnetor.OfficeLine.Wawi.MDE.MdeBelegArtHelper
    Return _realObject
  End Function

  ''' <summary>
  ''' Die Parametervariante wird nicht mehr unterstützt.
  ''' Zur Initialisierung wird die oleMandant und die sMDEBelegKennzeichen benötigt, da der MDE-Beleg ein abweichendes Belegkennzeichen als der WAWI-Beleg haben kann.
  ''' </summary>
  Public Sub Initialize(ByVal man As OLSysIInterop90.Mandant, ByVal mdeBelegArt As belteBex.MdeBelegart) Implements belteBex._MdeBelegArtHelper.Initialize
    Throw New NotSupportedException("Methode wird nicht mehr unterstützt, da MDE-Beleg abweichendes Belegkennzeichen abweichen kann. ( -> Initialize2)")
  End Sub

  Public ReadOnly Property nLagerbuchungWirkung() As Integer Implements belteBex._MdeBelegArtHelper.nLagerbuchungWirkung
    Get
      ' Reads the wrapped object's value on every access and caches nothing, so the result follows
      ' the helper's current state.
      Return Me._realObject.LagerbuchungWirkung
    End Get
  End Property

End Class
