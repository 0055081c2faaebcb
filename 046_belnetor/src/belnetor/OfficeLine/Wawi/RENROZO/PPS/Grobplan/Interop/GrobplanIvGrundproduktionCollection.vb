' Exposes the list of interval Grundproduktion entries to COM, together with the wrapped
' collection's recalculation, Dirty state and Arbeitsplatz list. Add, Count, Clear,
' RecalcBestandIntervallanfang, Dirty and Arbeitsplatze use the wrapped collection directly. Item,
' enumeration and Remove by position go through the inherited collection base, which the three
' overridden GetReal members supply.
Imports System.Runtime.InteropServices
Imports selveZo

Namespace belnetor.OfficeLine.Wawi.RENROZO.PPS.Grobplan.Interop
    <ProgId("selveZo.GrobplIvGrundprodCol")>
    <ComDefaultInterface(GetType(_GrobplIvGrundprodCol))>
    <Guid("cb7d0553-ad5e-47d7-b015-74b060264060")>
    <ClassInterface(ClassInterfaceType.None)>
    Public Class GrobplanIvGrundproduktionCollection
        Inherits Sagede.OfficeLine.Interop90.VBCollectionBase(Of GrobplanIvGrundproduktion, Grobplan.Entity.GrobplanGrundproduktion.GrobplanIntervallGrundproduktion)
        Implements GrobplIvGrundprodCol

        ''' <summary>
        ''' Either the collection passed in by GrobplanManager's grobplanIvGrundproduktionCollection
        ''' property, or a new empty one for COM-created instances; Remove, Clear and Add all act on
        ''' it.
        ''' </summary>
        Private _realObject As Grobplan.Entity.GrobplanGrundproduktion.GrobplanIntervallGrundproduktionCollection

        Public Sub New()
            _realObject = New Grobplan.Entity.GrobplanGrundproduktion.GrobplanIntervallGrundproduktionCollection
        End Sub

        Public Sub New(realObject As Grobplan.Entity.GrobplanGrundproduktion.GrobplanIntervallGrundproduktionCollection)
            _realObject = realObject
        End Sub

        Overloads Function GetEnumerator1() As IEnumerator Implements _GrobplIvGrundprodCol.GetEnumerator
            Return MyBase.GetEnumerator()
        End Function

        Private Function IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator1()
        End Function

        Public Overloads Function GetEnumerator() As IEnumerator
            Return GetEnumerator1()
        End Function


        Overloads ReadOnly Property Item(Index As Integer) As GrobplIvGrundprod Implements _GrobplIvGrundprodCol.Item
            Get
                Return MyBase.item(Index)
            End Get
        End Property


        Function GetRealObject() As Grobplan.Entity.GrobplanGrundproduktion.GrobplanIntervallGrundproduktionCollection
            Return _realObject
        End Function

        Overloads Sub Add(oItem As GrobplIvGrundprod) Implements _GrobplIvGrundprodCol.Add
            ' The added item must be this assembly's GrobplanIvGrundproduktion wrapper; only the
            ' wrapped entity is stored, not the wrapper.
            _realObject.Add(DirectCast(oItem, Interop.GrobplanIvGrundproduktion).GetRealObject)
        End Sub

        Overloads ReadOnly Property Count As Integer Implements _GrobplIvGrundprodCol.Count
            Get
                Return _realObject.Count
            End Get
        End Property

        Overloads Sub Remove(index As Integer) Implements _GrobplIvGrundprodCol.Remove
            MyBase.RemoveAt(index)
        End Sub


        Protected Overrides ReadOnly Property GetRealEnumerator As IEnumerator
            Get
                Return _realObject.GetEnumerator
            End Get
        End Property

        Protected Overrides ReadOnly Property GetRealItem(index As String) As Grobplan.Entity.GrobplanGrundproduktion.GrobplanIntervallGrundproduktion
            Get
                Sagede.Core.Tools.COMInteropHelper.HandleString(index)
                ' CInt turns the index string into a number, so "0" selects position 0 and
                ' non-numeric text throws InvalidCastException.
                Return _realObject(CInt(index))
            End Get
        End Property

        Protected Overrides ReadOnly Property GetRealList As IList(Of Grobplan.Entity.GrobplanGrundproduktion.GrobplanIntervallGrundproduktion)
            Get
                If _realObject Is Nothing Then
                    _realObject = Nothing
                End If
                Return _realObject
            End Get
        End Property

        ''' <summary>
        ''' The wrapped collection does the whole recalculation from the interval date and the
        ''' Bestand value passed in; nothing is cached here.
        ''' </summary>
        Sub RecalcBestandIntervallanfang(intervall As Date, bestandWochenanfang As Decimal) Implements _GrobplIvGrundprodCol.RecalcBestandIntervallanfang
            _realObject.RecalcBestandIntervallanfang(intervall, bestandWochenanfang)
        End Sub


        ''' <summary>
        ''' Read live from the wrapped collection on each access; this wrapper keeps no flag of its
        ''' own.
        ''' </summary>
        ReadOnly Property Dirty As Boolean Implements _GrobplIvGrundprodCol.Dirty
            Get
                Return _realObject.Dirty
            End Get
        End Property

        Sub Clear() Implements _GrobplIvGrundprodCol.Clear
            _realObject.Clear()
        End Sub

        ReadOnly Property Arbeitsplatze As GrobplIvGrundprodApCol Implements _GrobplIvGrundprodCol.Arbeitsplatze
            Get
                ' Each read builds a new GrobplanIvGrundproduktionApCollection wrapper around
                ' whatever Arbeitsplatze the wrapped collection returns at that moment.
                Return New GrobplanIvGrundproduktionApCollection(_realObject.Arbeitsplatze)
            End Get
        End Property
    End Class
End Namespace
