' Declares the COM-imported interface for one IL145 record. The COM object does all the work, and
' .NET only calls through this interface. It has a Clear method and read/write properties for a
' counter, a version, a text code, five text lines, and an error number with its text. Each member
' is bound to a fixed dispatch ID.
Namespace selreLio
''' <summary>
''' The GUID and the member order must match the COM definition, because ComImport maps the
''' declaration order onto the COM vtable.
''' </summary>
<System.Runtime.InteropServices.ComImport()> <System.Runtime.InteropServices.Guid("A77AF2CF-523F-4886-A884-BBB40893AD9B")> _
Public Interface _EDI_IL145


  <System.Runtime.InteropServices.DispIdAttribute(1610809354)> Sub Clear()


  ' -- Properties -------------------------------------------------------

  <System.Runtime.InteropServices.DispIdAttribute(1745027081)> Property IL_Belegezaehler() As Short

  <System.Runtime.InteropServices.DispIdAttribute(1745027080)> Property IL_VERSION() As String

  <System.Runtime.InteropServices.DispIdAttribute(1745027079)> Property IL_TextCode() As String

  <System.Runtime.InteropServices.DispIdAttribute(1745027078)> Property IL_Text1() As String

  <System.Runtime.InteropServices.DispIdAttribute(1745027077)> Property IL_Text2() As String

  <System.Runtime.InteropServices.DispIdAttribute(1745027076)> Property IL_Text3() As String

  <System.Runtime.InteropServices.DispIdAttribute(1745027075)> Property IL_Text4() As String

  <System.Runtime.InteropServices.DispIdAttribute(1745027074)> Property IL_Text5() As String

  <System.Runtime.InteropServices.DispIdAttribute(1745027073)> Property IL_Fehlernummer() As Integer

  <System.Runtime.InteropServices.DispIdAttribute(1745027072)> Property IL_Fehlertext() As String

  <System.Runtime.InteropServices.DispIdAttribute(1745027084)> Property UserProperties() As OLSysIInterop90.UserPropertyCollection

End Interface
End Namespace
