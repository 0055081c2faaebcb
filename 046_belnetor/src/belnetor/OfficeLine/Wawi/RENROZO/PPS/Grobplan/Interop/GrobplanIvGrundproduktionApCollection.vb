' Exposes an interval's list of Grundproduktion Arbeitsplatz entries to COM. Add, Count, Clear,
' RemoveByItem and CopyTo act on the wrapped collection directly. Item, enumeration and Remove by
' position go through the inherited collection base, which this class feeds by overriding the
' three GetReal members. Arguments coming from COM must be this assembly's wrapper types, because
' they are unwrapped with DirectCast.
Imports System.Runtime.InteropServices
Imports selveZo

Namespace belnetor.OfficeLine.Wawi.RENROZO.PPS.Grobplan.Interop
    <ProgId("selveZo.GrobplIvGrundprodApCol")>
    <ComDefaultInterface(GetType(_GrobplIvGrundprodApCol))>
    <Guid("ff267b97-40b9-4655-8aab-968b6f3b3e0e")>
    <ClassInterface(ClassInterfaceType.None)>
    Public Class GrobplanIvGrundproduktionApCollection
        Inherits Sagede.OfficeLine.Interop90.VBCollectionBase(Of GrobplanIvGrundproduktionAp, Grobplan.Entity.GrobplanGrundproduktion.GrobplanIntervallGrundproduktionAp)
        Implements GrobplIvGrundprodApCol

        ''' <summary>
        ''' Both routes share this list, so removing an entry through RemoveByItem is reflected in
        ''' Item and Count right away.
        ''' </summary>
        Private _realObject As Grobplan.Entity.GrobplanGrundproduktion.GrobplanIntervallGrundproduktionApCollection

        Public Sub New()
            _realObject = New Grobplan.Entity.GrobplanGrundproduktion.GrobplanIntervallGrundproduktionApCollection
        End Sub

        Public Sub New(realObject As Grobplan.Entity.GrobplanGrundproduktion.GrobplanIntervallGrundproduktionApCollection)
            _realObject = realObject
        End Sub

        ''' <summary>
        ''' The COM, IEnumerable and public enumerator entry points all lead to the collection
        ''' base's GetEnumerator.
        ''' </summary>
        Overloads Function GetEnumerator1() As IEnumerator Implements _GrobplIvGrundprodApCol.GetEnumerator
            Return MyBase.GetEnumerator()
        End Function

        Private Function IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator1()
        End Function

        Public Overloads Function GetEnumerator() As IEnumerator
            Return GetEnumerator1()
        End Function


        Overloads ReadOnly Property Item(Index As Integer) As GrobplIvGrundprodAp Implements _GrobplIvGrundprodApCol.Item
            Get
                Return MyBase.item(Index)
            End Get
        End Property


        Function GetRealObject() As Grobplan.Entity.GrobplanGrundproduktion.GrobplanIntervallGrundproduktionApCollection
            Return _realObject
        End Function

        Overloads Sub Add(oItem As GrobplIvGrundprodAp) Implements _GrobplIvGrundprodApCol.Add
            _realObject.Add(DirectCast(oItem, Interop.GrobplanIvGrundproduktionAp).GetRealObject)
        End Sub


        Overloads ReadOnly Property Count As Integer Implements _GrobplIvGrundprodApCol.Count
            Get
                Return _realObject.Count
            End Get
        End Property

        ''' <summary>
        ''' Remove takes a position and goes through the base's RemoveAt. RemoveByItem below instead
        ''' unwraps the given entry and removes that entity from the wrapped collection.
        ''' </summary>
        Overloads Sub Remove(index As Integer) Implements _GrobplIvGrundprodApCol.Remove
            MyBase.RemoveAt(index)
        End Sub


        Protected Overrides ReadOnly Property GetRealEnumerator As IEnumerator
            Get
                Return _realObject.GetEnumerator
            End Get
        End Property

        Protected Overrides ReadOnly Property GetRealItem(index As String) As Grobplan.Entity.GrobplanGrundproduktion.GrobplanIntervallGrundproduktionAp
            Get
                Sagede.Core.Tools.COMInteropHelper.HandleString(index)
                ' The string index is converted with CInt, so "1" reads position 1, "1.5" rounds
                ' to 2, and non-numeric text throws InvalidCastException.
                Return _realObject(CInt(index))
            End Get
        End Property

        Protected Overrides ReadOnly Property GetRealList As IList(Of Grobplan.Entity.GrobplanGrundproduktion.GrobplanIntervallGrundproduktionAp)
            Get
                If _realObject Is Nothing Then
                    _realObject = Nothing
                End If
                Return _realObject
            End Get
        End Property
        Public Sub Clear() Implements _GrobplIvGrundprodApCol.Clear
            _realObject.Clear()
        End Sub

        Public Sub RemoveByItem(oItem As GrobplIvGrundprodAp) Implements _GrobplIvGrundprodApCol.RemoveByItem
            ' Only the unwrapped entity is handed on, so the wrapped collection's own matching
            ' decides which entry is removed.
            _realObject.Remove(DirectCast(oItem, Interop.GrobplanIvGrundproduktionAp).GetRealObject)
        End Sub

        Public Sub CopyTo(oGrobplIvGrundprodApCol As GrobplIvGrundprodApCol, oParent As GrobplIvGrundprod) Implements _GrobplIvGrundprodApCol.CopyTo
            ' The target collection and the parent are both unwrapped before the wrapped
            ' collection's CopyTo runs. If either is not this assembly's wrapper type, DirectCast
            ' throws before anything is copied.
            _realObject.CopyTo(DirectCast(oGrobplIvGrundprodApCol, Interop.GrobplanIvGrundproduktionApCollection).GetRealObject, DirectCast(oParent, Interop.GrobplanIvGrundproduktion).GetRealObject)
        End Sub
    End Class
End Namespace
