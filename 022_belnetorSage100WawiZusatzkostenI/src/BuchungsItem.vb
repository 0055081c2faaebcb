' Wraps one Entities.BuchungsItem for COM. Initialize and the oBuchung property convert between
' the Interop90 Buchung and the inner Buchung, and the other members pass straight to the inner
' item. Buchungen builds these wrappers around items of its inner list.
Imports System.Runtime.InteropServices

Imports zalreTec
Imports belnetor.Sage100.Wawi.Zusatzkosten.Entities

Imports OLReweIBuchung90
Imports OLSysIInterop90
Imports Sagede.OfficeLine.Wawi.Tools

<Guid("d30c5d45-6c81-4c36-99f0-dac2bfa19fea")>
<ComDefaultInterface(GetType(zalreTec._BuchungsItem))>
<ClassInterface(ClassInterfaceType.None)>
<ProgId("zalreTec.BuchungsItem")>
Public Class BuchungsItem
	Implements zalreTec.BuchungsItem

	Private _realObject As Entities.BuchungsItem

	Public Sub New()
		_realObject = New Entities.BuchungsItem
	End Sub

	Public Sub New(ByVal realObject As Entities.BuchungsItem)
		_realObject = realObject
	End Sub

	Public Function GetRealObject() As Entities.BuchungsItem
		Return _realObject
	End Function

	Public Sub Initialize(ByVal oBuchung As OLReweIBuchung90.Buchung) Implements zalreTec.BuchungsItem.Initialize
		' oBuchung must be the Interop90 Buchung class; the inner item receives only its real
		' object.
		_realObject.Initialize(CType(oBuchung, Sagede.OfficeLine.Rewe.Buchungsautomat.Interop90.Buchung).GetRealObject)
	End Sub

	''' <summary>
	''' Named sToString so it does not clash with Object.ToString; through Implements, COM callers
	''' still see it as ToString.
	''' </summary>
	Public Function sToString() As String Implements zalreTec.BuchungsItem.ToString
		Return _realObject.ToString
	End Function

	Public Sub Dispose() Implements zalreTec.BuchungsItem.Dispose
		_realObject.Dispose()
	End Sub

	Public Property oBuchung() As OLReweIBuchung90.Buchung Implements zalreTec.BuchungsItem.Buchung
		Get
			' Each read wraps the inner Buchung in a new Interop90 Buchung.
			Return New Sagede.OfficeLine.Rewe.Buchungsautomat.Interop90.Buchung(_realObject.Buchung)
		End Get
		Set(ByVal Value As OLReweIBuchung90.Buchung)
			' Assigning Nothing sets the inner Buchung to Nothing; any other value must be the
			' Interop90 Buchung class so it can be unwrapped.
			Dim realItem As Sagede.OfficeLine.Rewe.Buchungsautomat.Buchung = Nothing
			If Not Value Is Nothing Then
				realItem = CType(Value, Sagede.OfficeLine.Rewe.Buchungsautomat.Interop90.Buchung).GetRealObject
			End If
			_realObject.Buchung = realItem
		End Set
	End Property

	Public ReadOnly Property CollectionKey As String Implements zalreTec.BuchungsItem.CollectionKey
		Get
			' The key comes straight from the inner item.
			Return _realObject.CollectionKey
		End Get
	End Property

End Class
