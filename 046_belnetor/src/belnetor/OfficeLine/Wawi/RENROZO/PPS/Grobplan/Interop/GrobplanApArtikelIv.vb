Imports System.Runtime.InteropServices
Imports selveZo

Namespace belnetor.OfficeLine.Wawi.RENROZO.PPS.Grobplan.Interop

    ''' <summary>COM wrapper of an article's interval on a work station: its orders, totals and the moves noted for it.</summary>
    <ProgId("selveZo.GrobplApArtikelIv")>
    <ComDefaultInterface(GetType(_GrobplApArtikelIv))>
    <Guid("d61a5e38-9b27-4f0c-8a4d-5e1c7b2f9a06")>
    <ClassInterface(ClassInterfaceType.None)>
    Public Class GrobplanApArtikelIv
        Implements GrobplApArtikelIv

        ''' <summary>
        ''' The wrapped entity; all members read it or call it directly.
        ''' </summary>
        Private ReadOnly _realObject As Entity.Grobplan.GrobplanApArtikelIntervall

        ''' <summary>
        ''' Parameterless constructor with a new empty interval entity, for creation from COM.
        ''' </summary>
        Public Sub New()
            _realObject = New Entity.Grobplan.GrobplanApArtikelIntervall()
        End Sub

        Public Sub New(realObject As Entity.Grobplan.GrobplanApArtikelIntervall)
            _realObject = realObject
        End Sub

        Public Function GetRealObject() As Entity.Grobplan.GrobplanApArtikelIntervall
            Return _realObject
        End Function

        ReadOnly Property Parent As GrobplApArtikel Implements _GrobplApArtikelIv.Parent
            Get
                ' Each read builds a new GrobplanApArtikel wrapper over the entity's Parent.
                Return New GrobplanApArtikel(_realObject.Parent)
            End Get
        End Property
        ReadOnly Property intervall As Date Implements _GrobplApArtikelIv.intervall
            Get
                ' The interval start comes from the nested Intervall object;
                ' KalenderwocheDatumBeginn returns this same value.
                Return _realObject.Intervall.Intervall
            End Get
        End Property
        ReadOnly Property intervallDauer As GrobplanIntervallDauer Implements _GrobplApArtikelIv.intervallDauer
            Get
                ' The entity's duration is cast to the COM-visible GrobplanIntervallDauer type.
                Return CType(_realObject.Intervall.IntervallDauer, GrobplanIntervallDauer)
            End Get
        End Property
        ReadOnly Property Kalenderwoche As Integer Implements _GrobplApArtikelIv.Kalenderwoche
            Get
                Return _realObject.Intervall.Kalenderwoche
            End Get
        End Property
        ReadOnly Property KalenderwocheDatumBeginn As Date Implements _GrobplApArtikelIv.KalenderwocheDatumBeginn
            Get
                Return _realObject.Intervall.Intervall
            End Get
        End Property
        ReadOnly Property KalenderwocheDatumEnde As Date Implements _GrobplApArtikelIv.KalenderwocheDatumEnde
            Get
                ' Ende is the first day after the interval, so one day is removed: with Ende seven
                ' days after the start, the reported last day is six days after it.
                Return _realObject.Intervall.Ende.AddDays(-1)
            End Get
        End Property
        Property Memo As String Implements _GrobplApArtikelIv.Memo
            Get
                Return _realObject.Memo
            End Get
            Set(value As String)
                ' The incoming string goes through COMInteropHelper.HandleString before it is
                ' stored on the entity.
                Sagede.Core.Tools.COMInteropHelper.HandleString(value)
                _realObject.Memo = value
            End Set
        End Property
        ReadOnly Property Fertigungsmenge As Decimal Implements _GrobplApArtikelIv.Fertigungsmenge
            Get
                Return _realObject.Fertigungsmenge
            End Get
        End Property
        ReadOnly Property Istmenge As Decimal Implements _GrobplApArtikelIv.Istmenge
            Get
                Return _realObject.Istmenge
            End Get
        End Property
        ReadOnly Property Restmenge As Decimal Implements _GrobplApArtikelIv.Restmenge
            Get
                Return _realObject.Restmenge
            End Get
        End Property
        ReadOnly Property AnzahlPaletten As Decimal Implements _GrobplApArtikelIv.AnzahlPaletten
            Get
                Return _realObject.AnzahlPaletten
            End Get
        End Property
        ReadOnly Property FertigungsmengeFaMengeneinheit As Decimal Implements _GrobplApArtikelIv.FertigungsmengeFaMengeneinheit
            Get
                Return _realObject.FertigungsmengeFaMengeneinheit
            End Get
        End Property
        ReadOnly Property FarbeID As Integer Implements _GrobplApArtikelIv.FarbeID
            Get
                Return _realObject.FarbeID
            End Get
        End Property
        ReadOnly Property GrobplApArtikelIvFaCollection As GrobplApArtikelIvFaCol Implements _GrobplApArtikelIv.GrobplApArtikelIvFaCollection
            Get
                ' Each read builds a new wrapper over the entity's FaCollection.
                Return New GrobplanApArtikelIvFaCollection(_realObject.FaCollection)
            End Get
        End Property
        ReadOnly Property GrobplFaVerschiebungen As GrobplFaVerschiebungCol Implements _GrobplApArtikelIv.GrobplFaVerschiebungen
            Get
                ' Wraps the entity's whole FaVerschiebungen list, in a new wrapper on each read.
                Return New GrobplanFaVerschiebungCollection(_realObject.FaVerschiebungen)
            End Get
        End Property
        ReadOnly Property ToStringFaBelege As String Implements _GrobplApArtikelIv.ToStringFaBelege
            Get
                Return _realObject.ToStringFaBelege
            End Get
        End Property
        Function GetGrobplFaVerschiebungen(FaBelID As Integer) As GrobplFaVerschiebungCol Implements _GrobplApArtikelIv.GetGrobplFaVerschiebungen
            ' Unlike GrobplFaVerschiebungen, this wraps only the list the entity returns for the
            ' given FaBelID.
            Return New GrobplanFaVerschiebungCollection(_realObject.GetFaVerschiebungen(FaBelID))
        End Function
        Sub AddNewFa(Fertigungsmenge As Decimal, Sollstarttermin As Date, Einlasten As Boolean, nModusMengenAenderung As Short, Kalenderwochen As GrobplanIntervallCol, GrobplApCollection As GrobplApCol) Implements _GrobplApArtikelIv.AddNewFa
            ' Kalenderwochen may be Nothing and is then passed on as Nothing; any other value must
            ' be a GrobplanIntervallCollection, or CType raises InvalidCastException.
            _realObject.AddNewFa(Fertigungsmenge, Sollstarttermin, Einlasten, nModusMengenAenderung, If(Kalenderwochen Is Nothing, Nothing, CType(Kalenderwochen, GrobplanIntervallCollection).GetRealObject()))
        End Sub
        Sub SynchronizeFaVerschiebungen(grobplanFaVerschiebungen As GrobplFaVerschiebungCol) Implements _GrobplApArtikelIv.SynchronizeFaVerschiebungen
            ' Replaces the entity's FaVerschiebungen reference with the list wrapped by the
            ' argument; passing Nothing fails at GetRealObject with NullReferenceException.
            _realObject.FaVerschiebungen = CType(grobplanFaVerschiebungen, GrobplanFaVerschiebungCollection).GetRealObject()
        End Sub
    End Class

End Namespace
