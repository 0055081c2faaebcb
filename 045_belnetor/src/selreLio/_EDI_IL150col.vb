' Declares the COM-imported collection of EDI_IL150 items. It mirrors the IL145 collection member
' for member and uses the same dispatch IDs.
Namespace selreLio
<System.Runtime.InteropServices.ComImport()> <System.Runtime.InteropServices.Guid("5DDA8125-E770-4F8E-9F1F-8C7D240B9641")> _
Public Interface _EDI_IL150col


  ''' <summary>
  ''' ILx is passed ByRef, so a reassignment made by the COM side is visible to the caller.
  ''' </summary>
  <System.Runtime.InteropServices.DispIdAttribute(1610809345)> Sub Add(ByRef ILx As EDI_IL150)
 
  <System.Runtime.InteropServices.DispIdAttribute(1610809346)> Sub Remove(lIndex As Integer)
 
  <System.Runtime.InteropServices.DispIdAttribute(1610809347)> Function Count() As Integer
 
  ''' <summary>
  ''' Item is the default property, so col(i) reads an element.
  ''' </summary>
  <System.Runtime.InteropServices.DispIdAttribute(1745027072)> Default ReadOnly Property Item(Index As Integer) As EDI_IL150
 
  <System.Runtime.InteropServices.DispIdAttribute(1610809348)> Sub Clear()
 
  <System.Runtime.InteropServices.DispIdAttribute(1610809349)> Function NewEnum() As <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IUnknown)> System.Object
 
End Interface
End Namespace
