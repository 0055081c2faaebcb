' Exposes the planning manager to COM as a thin layer over a business-logic manager. A COM client
' creates it with the parameterless constructor, which builds a default manager. It then calls
' InitializeKalenderwochen or InitializeArbeitstage, each of which replaces that manager with one
' built from the Mandant and a start week or start date. Every other member forwards to the
' current manager, and collection properties wrap that manager's collections anew on each read.
' Wrappers read before a re-initialisation keep the old manager's collections.
Imports System.Runtime.InteropServices
Imports OLSysIInterop90
Imports Sagede.OfficeLine.Interop90
Imports selveZo


Namespace belnetor.OfficeLine.Wawi.RENROZO.PPS.Grobplan.Interop
    <ProgId("selveZo.GrobplManager")>
    <ComDefaultInterface(GetType(_GrobplManager))>
    <Guid("b4aa7b76-aea8-4a26-a555-2fbf05f7f317")>
    <ClassInterface(ClassInterfaceType.None)>
    Public Class GrobplanManager
        Implements GrobplManager

        ''' <summary>
        ''' Every member reads this field at call time, so replacing it in either Initialize method
        ''' redirects all later calls.
        ''' </summary>
        Private _realObject As BusinessLogic.GrobplanManager

        Public Sub New()
            _realObject = New BusinessLogic.GrobplanManager
        End Sub

        Public Sub New(realObject As BusinessLogic.GrobplanManager)
            _realObject = realObject
        End Sub

        Public Function GetRealObject() As BusinessLogic.GrobplanManager
            Return _realObject
        End Function

#Region "_GrobplManager Member"
        ReadOnly Property AnzahlIntervalleVorschau As Short Implements _GrobplManager.AnzahlIntervalleVorschau
            Get
                Return _realObject.AnzahlIntervalleVorschau
            End Get
        End Property

        ''' <summary>
        ''' Two reads give two different wrapper objects around the current manager's collection.
        ''' </summary>
        ReadOnly Property grobplanApCollection As GrobplApCol Implements _GrobplManager.grobplanApCollection
            Get
                Return New GrobplanApCollection(_realObject.GrobplanApCollection)
            End Get
        End Property

        ''' <summary>
        ''' Calling this before InitializeKalenderwochen or InitializeArbeitstage has no effect on
        ''' the manager those calls create, because they discard the current one.
        ''' </summary>
        Sub InitializeGrobplanCollection() Implements _GrobplManager.InitializeGrobplanCollection
            _realObject.InitializeGrobplanCollection()
        End Sub

        Sub InitializeKalenderwochen(man As OLSysIInterop90.Mandant, kalenderwocheStart As Integer) Implements _GrobplManager.InitializeKalenderwochen
            ' Discards the current manager, along with anything earlier Initialize or Execute
            ' calls built in it. The new manager is built from the unwrapped Mandant and a week
            ' number. The Mandant must be the interop Mandant wrapper, otherwise DirectCast throws
            ' InvalidCastException.
            _realObject = New BusinessLogic.GrobplanManager(DirectCast(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, kalenderwocheStart)
        End Sub

        Sub InitializeArbeitstage(man As OLSysIInterop90.Mandant, datumStart As Date) Implements _GrobplManager.InitializeArbeitstage
            ' The same replacement as InitializeKalenderwochen, but through the manager
            ' constructor overload that takes a start date.
            _realObject = New BusinessLogic.GrobplanManager(DirectCast(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, datumStart)
        End Sub

        ReadOnly Property Errors As OLSysIInterop90.ErrorCollection Implements _GrobplManager.Errors
            Get
                ' Each read wraps the current manager's errors, so they reflect an Execute run
                ' only while no Initialize call has replaced that manager since.
                Return New Sagede.OfficeLine.Interop90.ErrorCollection(_realObject.Errors)
            End Get
        End Property

        Sub Execute() Implements _GrobplManager.Execute
            _realObject.Execute()
        End Sub

#End Region

#Region "_GrobplManager Member 1"
        Sub SynchronizeFaVerschiebungen(grobplanFaVerschiebungen As GrobplFaVerschiebungCol) Implements _GrobplManager.SynchronizeFaVerschiebungen
            ' The argument must be this assembly's GrobplanFaVerschiebungCollection wrapper; the
            ' manager receives only its unwrapped collection.
            Dim realFaVerschiebungen As Grobplan.GrobplanFaVerschiebungCollection = DirectCast(grobplanFaVerschiebungen, GrobplanFaVerschiebungCollection).GetRealObject
            _realObject.SynchronizeFaVerschiebungen(realFaVerschiebungen)
        End Sub

        ''' <summary>
        ''' The FarblDarstellung values and MengeneinheitDezimalstellen are read unchanged from the
        ''' current manager on each access.
        ''' </summary>
        ReadOnly Property FarblDarstellungArbeitsplatzgruppeSumme As Integer Implements _GrobplManager.FarblDarstellungArbeitsplatzgruppeSumme
            Get
                Return _realObject.FarblDarstellungArbeitsplatzgruppeSumme
            End Get
        End Property

        ReadOnly Property FarblDarstellungFaBegonnen As Integer Implements _GrobplManager.FarblDarstellungFaBegonnen
            Get
                Return _realObject.FarblDarstellungFaBegonnen
            End Get
        End Property

        ReadOnly Property FarblDarstellungFaNeu As Integer Implements _GrobplManager.FarblDarstellungFaNeu
            Get
                Return _realObject.FarblDarstellungFaNeu
            End Get
        End Property

        ReadOnly Property FarblDarstellungFaNichtEingelastet As Integer Implements _GrobplManager.FarblDarstellungFaNichtEingelastet
            Get
                Return _realObject.FarblDarstellungFaNichtEingelastet
            End Get
        End Property

        ReadOnly Property FarblDarstellungKalenderwocheMemo As Integer Implements _GrobplManager.FarblDarstellungKalenderwocheMemo
            Get
                Return _realObject.FarblDarstellungKalenderwocheMemo
            End Get
        End Property

        ReadOnly Property FarblDarstellungKalenderwocheSumme As Integer Implements _GrobplManager.FarblDarstellungKalenderwocheSumme
            Get
                Return _realObject.FarblDarstellungKalenderwocheSumme
            End Get
        End Property

        ReadOnly Property MengeneinheitDezimalstellen As Short Implements _GrobplManager.MengeneinheitDezimalstellen
            Get
                Return _realObject.MengeneinheitDezimalstellen
            End Get
        End Property

        ''' <summary>
        ''' Only the interval date is passed; what gets saved for that interval comes from the
        ''' current manager's own state.
        ''' </summary>
        Sub SaveReihenfolge(intervall As Date) Implements _GrobplManager.SaveReihenfolge
            _realObject.SaveReihenfolge(intervall)
        End Sub

        ReadOnly Property ArtikelgruppenGrundproduktion As String Implements _GrobplManager.ArtikelgruppenGrundproduktion
            Get
                Return _realObject.ArtikelgruppenGrundproduktion
            End Get
        End Property

        ''' <summary>
        ''' InitializeGrundproduktion, this collection and SaveGrundproduktion all act on the
        ''' current manager. A re-initialisation between them therefore splits their work across two
        ''' managers.
        ''' </summary>
        ReadOnly Property grobplanIvGrundproduktionCollection As GrobplIvGrundprodCol Implements _GrobplManager.grobplanIvGrundproduktionCollection
            Get
                Return New GrobplanIvGrundproduktionCollection(_realObject.GrobPlanIntervallGrundproduktionCollection)
            End Get
        End Property

        Sub SaveGrundproduktion() Implements _GrobplManager.SaveGrundproduktion
            _realObject.SaveGrundproduktion()
        End Sub

        Sub InitializeGrundproduktion() Implements _GrobplManager.InitializeGrundproduktion
            _realObject.InitializeGrundproduktion()
        End Sub

        ReadOnly Property FarblDarstellungFaBeendet As Integer Implements _GrobplManager.FarblDarstellungFaBeendet
            Get
                Return _realObject.FarblDarstellungFaBeendet
            End Get
        End Property

        ReadOnly Property GrobplanIntervalle As GrobplanIntervallCol Implements _GrobplManager.GrobplanIntervalle
            Get
                ' Wraps the manager's IntervallCollection anew on each read; intervals added or
                ' removed through the wrapper change that collection directly.
                Return New GrobplanIntervallCollection(_realObject.IntervallCollection)
            End Get
        End Property

        Property UseGrobplanCollection4BestellDispo As Boolean Implements _GrobplManager.UseGrobplanCollection4BestellDispo
            Get
                Return False
            End Get
            Set(value As Boolean)
                Throw New NotImplementedException()
            End Set
        End Property

        ReadOnly Property AnzahlWerktage As Short Implements _GrobplManager.AnzahlWerktage
            Get
                Return _realObject.AnzahlWerktage
            End Get
        End Property

        ReadOnly Property intervallDauer As GrobplanIntervallDauer Implements _GrobplManager.intervallDauer
            Get
                Return _realObject.IntervallDauer
            End Get
        End Property

        ReadOnly Property Mengenart As GrobplanMengenart Implements _GrobplManager.Mengenart
            Get
                Return _realObject.Mengenart
            End Get
        End Property
#End Region
    End Class
End Namespace
