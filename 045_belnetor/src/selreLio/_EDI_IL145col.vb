' Declares the COM-imported collection of EDI_IL145 items, with add, remove, count, indexed
' access, clear and enumeration members. Every call goes to the COM object.
Namespace selreLio
<System.Runtime.InteropServices.ComImport()> <System.Runtime.InteropServices.Guid("92733DBA-3C1B-473C-8C29-1454883E32F7")> _
Public Interface _EDI_IL145col


  ''' <summary>
  ''' ILx is passed ByRef, so the COM side receives a pointer, and any reassignment it makes is
  ''' visible to the caller.
  ''' </summary>
  <System.Runtime.InteropServices.DispIdAttribute(1610809345)> Sub Add(ByRef ILx As EDI_IL145)
 
  <System.Runtime.InteropServices.DispIdAttribute(1610809346)> Sub Remove(lIndex As Integer)
 
  <System.Runtime.InteropServices.DispIdAttribute(1610809347)> Function Count() As Integer
 
  <System.Runtime.InteropServices.DispIdAttribute(1745027072)> Default ReadOnly Property Item(Index As Integer) As EDI_IL145
 
  <System.Runtime.InteropServices.DispIdAttribute(1610809348)> Sub Clear()
 
  ''' <summary>
  ''' NewEnum returns the enumerator as a bare IUnknown, which the caller must cast.
  ''' </summary>
  <System.Runtime.InteropServices.DispIdAttribute(1610809349)> Function NewEnum() As <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IUnknown)> System.Object
 
End Interface
End Namespace
