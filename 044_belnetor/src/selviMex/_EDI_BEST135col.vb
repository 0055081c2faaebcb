' Declares two COM-imported interfaces that describe the dispatch layout of collections of
' EDI_Best120 and EDI_Best130 objects, so .NET code can call them by Guid. They use the same
' DispIds member for member, with Item as the default property indexed by Integer.
Imports System.Runtime.InteropServices
Imports _EDI_BEST130col = selviMex._EDI_BEST130col


Namespace selviMex
	<ComImport(),
	Guid("56C416E4-EB5C-4F6F-9BC2-09E2D12AAD82")>
	Public Interface _EDI_BEST120col
		''' <summary>
		''' The item is passed ByRef as an In/Out interface pointer, so the callee may replace the
		''' reference the caller holds.
		''' </summary>
		<DispId(1610809345)> Sub Add(<[In](), Out(), MarshalAs(UnmanagedType.Interface)> ByRef bestx As EDI_Best120)
		<DispId(1610809346)> Sub Remove(<[In]()> ByVal lIndex As Integer)
		<DispId(1610809347)> Function Count() As Integer
		''' <summary>
		''' Default makes col(i) equivalent to col.Item(i) for VB callers.
		''' </summary>
		<DispId(1745027072)> Default ReadOnly Property Item(<[In]()> ByVal Index As Integer) As <MarshalAs(UnmanagedType.Interface)> EDI_Best120

		<DispId(1610809348)> Sub Clear()

		<DispId(1610809349)> Function NewEnum() As <MarshalAs(UnmanagedType.IUnknown)> Object
	End Interface

	<ComImport(),
	Guid("D854C272-D0F8-4297-814B-ECEA36DA2DC3")>
	Public Interface _EDI_BEST130col
		''' <summary>
		''' The DispIds match _EDI_BEST120col exactly; only the element type differs.
		''' </summary>
		<DispId(1610809345)> Sub Add(<[In](), Out(), MarshalAs(UnmanagedType.Interface)> ByRef bestx As EDI_Best130)
		<DispId(1610809346)> Sub Remove(<[In]()> ByVal lIndex As Integer)
		<DispId(1610809347)> Function Count() As Integer
		<DispId(1745027072)> Default ReadOnly Property Item(<[In]()> ByVal Index As Integer) As <MarshalAs(UnmanagedType.Interface)> EDI_Best130

		<DispId(1610809348)> Sub Clear()

		<DispId(1610809349)> Function NewEnum() As <MarshalAs(UnmanagedType.IUnknown)> Object
	End Interface
End Namespace
