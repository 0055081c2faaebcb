' Gives .NET code access to a COM collection of EDI_IO220 records, indexed by integer and
' enumerable through the IUnknown object that NewEnum returns.
Imports System.Runtime.InteropServices

Namespace landeZa

	<ComImport()> _
	<Guid("DCB6576F-2275-46B4-9F7D-A472F52C6C8B")> _
	Public Interface _EDI_IO220Col

		''' <summary>
		''' Because IOx is ByRef with In and Out, the COM side can hand back a different object
		''' reference after adding.
		''' </summary>
		<DispId(1610809345)> Sub Add(<[In](), Out(), MarshalAs(UnmanagedType.Interface)> ByRef IOx As EDI_IO220)
		<DispId(1610809346)> Sub Remove(<[In]()> ByVal lIndex As Integer)
		<DispId(1610809347)> Function Count() As Integer
		''' <summary>
		''' Default lets callers write col(i) instead of col.Item(i).
		''' </summary>
		<DispId(1745027072)> Default ReadOnly Property Item(<[In]()> ByVal Index As Integer) As <MarshalAs(UnmanagedType.Interface)> EDI_IO220
		<DispId(1610809348)> Sub Clear()
		<DispId(1610809349)> Function NewEnum() As <MarshalAs(UnmanagedType.IUnknown)> Object
	End Interface

End Namespace
