' Declares the COM-imported interface for one IL150 record. It has a Clear method and read/write
' properties for a counter, a version, an SSCC code, a size type ID with its label, an error
' number and text, and user properties. Every member is dispatched by a fixed ID into the COM
' object.
Namespace selreLio
''' <summary>
''' The GUID and the member order must stay as they are, because ComImport binds them to the COM
''' interface and its vtable slots.
''' </summary>
<System.Runtime.InteropServices.ComImport()> <System.Runtime.InteropServices.Guid("481FBB4A-6942-474E-A06B-DE06882775F9")> _
Public Interface _EDI_IL150


  <System.Runtime.InteropServices.DispIdAttribute(1610809351)> Sub Clear()


  ' -- Properties -------------------------------------------------------

  <System.Runtime.InteropServices.DispIdAttribute(1745027078)> Property IL_Belegezaehler() As Short

  <System.Runtime.InteropServices.DispIdAttribute(1745027077)> Property IL_VERSION() As String

  <System.Runtime.InteropServices.DispIdAttribute(1745027076)> Property IL_SSCCCode() As String

  <System.Runtime.InteropServices.DispIdAttribute(1745027075)> Property IL_GroesseTypID() As String

  <System.Runtime.InteropServices.DispIdAttribute(1745027074)> Property IL_GroesseTypBezeichnung() As String

  <System.Runtime.InteropServices.DispIdAttribute(1745027073)> Property IL_Fehlernummer() As Integer

  <System.Runtime.InteropServices.DispIdAttribute(1745027072)> Property IL_Fehlertext() As String

  <System.Runtime.InteropServices.DispIdAttribute(1745027081)> Property UserProperties() As OLSysIInterop90.UserPropertyCollection

End Interface
End Namespace
