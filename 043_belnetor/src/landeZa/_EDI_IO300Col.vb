' Same collection contract as the EDI_IO220 collection, but for EDI_IO300 records under its own
' Guid, so the two are distinct COM interfaces.
Imports System.Runtime.InteropServices

Namespace landeZa

	<ComImport()> _
	<Guid("41AED26C-F7B0-4DEC-9D9F-0FD6400F6232")> _
	Public Interface _EDI_IO300Col
		''' <summary>
		''' Since IOx is marshaled both ways, the caller's variable may point to another object when
		''' Add returns.
		''' </summary>
		<DispId(1610809345)> Sub Add(<[In](), Out(), MarshalAs(UnmanagedType.Interface)> ByRef IOx As EDI_IO300)
		<DispId(1610809346)> Sub Remove(<[In]()> ByVal lIndex As Integer)
		<DispId(1610809347)> Function Count() As Integer
		<DispId(1745027072)> Default ReadOnly Property Item(<[In]()> ByVal Index As Integer) As <MarshalAs(UnmanagedType.Interface)> EDI_IO300
		<DispId(1610809348)> Sub Clear()
		<DispId(1610809349)> Function NewEnum() As <MarshalAs(UnmanagedType.IUnknown)> Object
	End Interface

End Namespace
