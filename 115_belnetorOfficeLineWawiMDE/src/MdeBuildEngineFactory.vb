' Engine of the MDE documents (belnetor.OfficeLine.Wawi.MDE): MdeBuildEngineFactory picks the build engine
' for one MDE document by its MDE document type (abaMDEBelegarten) and hands it out as IMdeBuildEngine.
Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Shared

Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdeBuildEngineFactory

        ''' <summary>
        ''' Stock-take, picking, production feedback, pallet-in-pallet and stock bookings by the flags of the
        ''' MDE document type, else a sales or purchase document. The engine is initialized here.
        ''' </summary>
        Public Shared Function CreateBuildEngine(oMan As Sagede.OfficeLine.Engine.Mandant, nBelegjahr As Short, oMdeBeleg As MdeBeleg, errors As Object, bAutoVerarbeiten As Boolean) As Object
            ' errors arrives as Object. Anything that is not an ApplicationStateInfo, Nothing
            ' included, is replaced by a fresh one, which is then reachable only through the
            ' engine's Errors.
            Dim fehler = If(TryCast(errors, ApplicationStateInfo), New ApplicationStateInfo())
            ' An unknown MDE type gets a new MdeBelegart, so it takes whichever branch that
            ' object's default values select.
            Dim art = If(MdeBelegarten.Laden(oMan, oMdeBeleg.MdeBelegKennzeichen), New MdeBelegart())
            Dim e As New MdeBuildEngine With {.MdeBeleg = oMdeBeleg, .Errors = fehler, .Belegjahr = nBelegjahr, .AutoVerarbeiten = bAutoVerarbeiten}
            ' The first matching branch wins. A type with both IstInventur and IstLagerbewegung,
            ' for example, gets the stock-take engine.
            If art.IstInventur Then
                Dim b As New MdeBuildInventur()
                ' The engine's licence answer is copied into the wrapper, where Prepare checks it
                ' before anything else.
                e.Lizenz = b.Initialize(oMan, nBelegjahr, oMdeBeleg, fehler, bAutoVerarbeiten)
                ' Stock-take has no start step, since initBeleg always answers True. Its save
                ' ignores the AutoVerarbeiten flag, and it gives one result per stock booking.
                e.Setzen(b, b.MdeProtokoll, AddressOf b.MdeBelegVorbereiten, Function() True, AddressOf b.AddPosition, Function(s) b.SaveInventur(),
                         Function() b.Lagerbuchungen.Select(Function(x) Ergebnis(CStr(x.Handle), MdeEnum.MdeResultTyp.Lagerbuchung)))
            ElseIf art.IstKommissionierung Then
                Dim b As New MdeBuildKomm()
                e.Lizenz = b.Initialize(oMan, nBelegjahr, oMdeBeleg, fehler, bAutoVerarbeiten)
                ' Picking adds positions through KomAddPosition and answers a single result, the
                ' handle of the built document.
                e.Setzen(b, b.MdeProtokoll, AddressOf b.MdeBelegVorbereiten, Function() b.InitBeleg(Nothing), AddressOf b.KomAddPosition, Function(s) b.KomSaveBeleg(s, True),
                         Function() {Ergebnis(CStr(b.Beleg.Handle), MdeEnum.MdeResultTyp.Beleg)})
            ElseIf art.IstPpsRueckmeldung OrElse art.IstPPS Then
                Dim b As New MdeBuildPps()
                e.Lizenz = b.Initialize(oMan, nBelegjahr, oMdeBeleg, fehler, bAutoVerarbeiten)
                ' Each Rueckmeldungen entry's Item is cast to Rueckmeldung for its handle; an Item
                ' of another type throws InvalidCastException.
                e.Setzen(b, b.MdeProtokoll, AddressOf b.MdeBelegVorbereiten, Function() b.InitBeleg(Nothing), AddressOf b.AddPosition, Function(s) b.SaveBeleg(s, True),
                         Function() b.Rueckmeldungen.Select(Function(x) Ergebnis(CStr(CType(x.Item, Sagede.OfficeLine.Pps.RueckmeldungEngine.Rueckmeldung).Handle), MdeEnum.MdeResultTyp.Rueckmeldung)))
            ElseIf art.PalInPalWirkung <> MdeEnum.MDE_MODES_PAL_IN_PAL_WIRKUNG.MDE_PAL_IN_PAL_KEINE Then
                Dim b As New MdeBuildPalInPal()
                e.Lizenz = b.Initialize(oMan, nBelegjahr, oMdeBeleg, fehler, bAutoVerarbeiten)
                ' Pallet-in-pallet checks the document through MdeBuildBase.Vorbereiten and
                ' accepts each position without handing it over. SavePaletten takes the flag as
                ' its second argument, and each Paletten entry becomes a result key.
                e.Setzen(b, b.MdeProtokoll, Function() MdeBuildBase.Vorbereiten(oMdeBeleg, fehler), Function() b.bInitBeleg(Nothing), Function(p) True, Function(s) b.SavePaletten(True, s),
                         Function() b.Paletten.Select(Function(x) Ergebnis(x, MdeEnum.MdeResultTyp.Palette)))
            ElseIf art.IstLagerbewegung OrElse art.IstLagerumbuchung Then
                Dim b As New MdeBuildLager()
                e.Lizenz = b.Initialize(oMan, nBelegjahr, oMdeBeleg, fehler, bAutoVerarbeiten)
                ' Stock movements and transfers share this engine; SaveLagerbuchungen ignores the
                ' AutoVerarbeiten flag.
                e.Setzen(b, b.MdeProtokoll, AddressOf b.MdeBelegVorbereiten, Function() b.InitBeleg(Nothing), AddressOf b.AddPosition, Function(s) b.SaveLagerbuchungen(),
                         Function() b.Lagerbuchungen.Select(Function(x) Ergebnis(CStr(x.Handle), MdeEnum.MdeResultTyp.Lagerbuchung)))
            Else
                Dim b As New MdeBuildAbfBelege()
                e.Lizenz = b.Initialize(oMan, nBelegjahr, oMdeBeleg, fehler, bAutoVerarbeiten)
                ' zusammenfassen is False, so every MDE position becomes its own document line.
                e.Setzen(b, b.MdeProtokoll, AddressOf b.MdeBelegVorbereiten, Function() b.InitBeleg(Nothing), Function(p) b.AddPosition(p, Nothing, Nothing, False),
                         Function(s)
                             ' The MDE document is marked processed only after a successful save;
                             ' a failed save leaves it unprocessed.
                             If Not b.SaveBeleg(s, True) Then Return False
                             b.UpdateBelegStatus(True)
                             Return True
                         End Function,
                         Function() {Ergebnis(CStr(b.Beleg.Handle), MdeEnum.MdeResultTyp.Beleg)})
            End If
            Return e
        End Function

        ''' <summary>
        ''' The key is the built object's handle as text, or the pallet entry itself.
        ''' </summary>
        Private Shared Function Ergebnis(key As String, typ As MdeEnum.MdeResultTyp) As MdeBelegResult
            Return New MdeBelegResult With {.Key = key, .Type = typ}
        End Function

    End Class

    ''' <summary>
    ''' One build engine behind IMdeBuildEngine: Prepare checks the MDE document and starts the target
    ''' object, Execute adds every position, saves and collects what was built. Nothing runs when the
    ''' licence check of the engine refused.
    ''' </summary>
    Public Class MdeBuildEngine
        Implements IMdeBuildEngine

        ''' <summary>
        ''' Raised by Execute around the loop over the positions.
        ''' </summary>
        Public Event MeterInit(sender As Object, e As TaskMeterInitEventArgs) Implements IMdeBuildEngine.MeterInit
        Public Event MeterRemove(sender As Object, e As EventArgs) Implements IMdeBuildEngine.MeterRemove
        Public Event MeterUpdate(sender As Object, e As TaskMeterUpdateEventArgs) Implements IMdeBuildEngine.MeterUpdate
        Public Event StatusSet(sender As Object, e As TaskStatusSetEventArgs) Implements IMdeBuildEngine.StatusSet
        Public Event StatusReset(sender As Object, e As EventArgs) Implements IMdeBuildEngine.StatusReset

        ''' <summary>The engine that does the work (MdeBuildAbfBelege, MdeBuildKomm, MdeBuildLager, ...).</summary>
        Public ReadOnly Property Engine As Object
        ''' <summary>
        ''' Copied from the engine's Initialize. When False, Prepare leaves _bereit False and
        ''' Execute does nothing.
        ''' </summary>
        Friend Lizenz As Boolean
        ''' <summary>
        ''' Filled by Setzen and called without a Nothing check, so Setzen must run before Prepare
        ''' or Execute; CreateBuildEngine does this in each branch.
        ''' </summary>
        Private _vorbereiten, _initBeleg As Func(Of Boolean)
        Private _hinzufuegen As Func(Of MdeBelegPosition, Boolean)
        Private _speichern As Func(Of Boolean, Boolean)
        Private _ergebnisse As Func(Of IEnumerable(Of MdeBelegResult))
        ''' <summary>
        ''' Set by Prepare and cleared at the start of Execute, so one Prepare allows one Execute; a
        ''' second Execute does nothing.
        ''' </summary>
        Private _bereit As Boolean

        ''' <summary>
        ''' Writes the backing fields of the read-only Engine and MdeProtokoll. The protocol is the
        ''' engine's own object, so entries the engine adds show up here.
        ''' </summary>
        Friend Sub Setzen(engine As Object, protokoll As MdeProtokoll, vorbereiten As Func(Of Boolean), initBeleg As Func(Of Boolean), hinzufuegen As Func(Of MdeBelegPosition, Boolean),
                          speichern As Func(Of Boolean, Boolean), ergebnisse As Func(Of IEnumerable(Of MdeBelegResult)))
            _Engine = engine
            _MdeProtokoll = protokoll
            _vorbereiten = vorbereiten
            _initBeleg = initBeleg
            _hinzufuegen = hinzufuegen
            _speichern = speichern
            _ergebnisse = ergebnisse
        End Sub

        Public Property Belegjahr As Short Implements IMdeBuildEngine.Belegjahr
        Public Property AutoVerarbeiten As Boolean Implements IMdeBuildEngine.AutoVerarbeiten
        Public Property TrotzWarnungSpeichern As Boolean Implements IMdeBuildEngine.TrotzWarnungSpeichern
        Public Property Errors As ApplicationStateInfo Implements IMdeBuildEngine.Errors
        Public Property MdeBeleg As MdeBeleg Implements IMdeBuildEngine.MdeBeleg
        Public ReadOnly Property MdeProtokoll As MdeProtokoll Implements IMdeBuildEngine.MdeProtokoll
        Public Property Message As Sagede.OfficeLine.Wawi.Basic.Message Implements IMdeBuildEngine.Message
        Public ReadOnly Property BelegResults As New MdeBelegResults Implements IMdeBuildEngine.BelegResults

        ''' <summary>
        ''' GetProperty matches the exact, case-sensitive name. An engine without that property
        ''' answers Nothing; otherwise CallByName reads it late bound.
        ''' </summary>
        Private Function Wert(name As String) As Object
            If Engine.GetType().GetProperty(name) Is Nothing Then Return Nothing
            Return CallByName(Engine, name, CallType.Get)
        End Function

        Public ReadOnly Property QuellPaletten As Object Implements IMdeBuildEngine.QuellPaletten
            Get
                Return Wert("QuellPaletten")
            End Get
        End Property
        Public ReadOnly Property ZielPaletten As Object Implements IMdeBuildEngine.ZielPaletten
            Get
                Return Wert("ZielPaletten")
            End Get
        End Property
        Public ReadOnly Property PrintPaletten As Object Implements IMdeBuildEngine.PrintPaletten
            Get
                Return Wert("PrintPaletten")
            End Get
        End Property
        Public ReadOnly Property DruckModusPaletten As Object Implements IMdeBuildEngine.DruckModusPaletten
            Get
                Return Wert("DruckmodusPaletten")
            End Get
        End Property
        Public ReadOnly Property PalettenDruckJobId As Integer Implements IMdeBuildEngine.PalettenDruckJobId
            Get
                ' A missing property or a Nothing value gives 0.
                Dim v = Wert("PalettenDruckJobId")
                Return If(v Is Nothing, 0, CInt(v))
            End Get
        End Property

        Public Sub Prepare() Implements IMdeBuildEngine.Prepare
            ' Short-circuit: without a licence no checks run, and a failed vorbereiten means
            ' initBeleg is never called.
            _bereit = Lizenz AndAlso _vorbereiten() AndAlso _initBeleg()
        End Sub

        Public Sub Execute() Implements IMdeBuildEngine.Execute
            If Not _bereit Then Return
            _bereit = False
            RaiseEvent StatusSet(Me, New TaskStatusSetEventArgs("MDE-Beleg " & MdeBeleg.MdeBelID))
            RaiseEvent MeterInit(Me, New TaskMeterInitEventArgs("MDE-Beleg " & MdeBeleg.MdeBelID, MdeBeleg.MdePositionen.Count))
            ' Message is optional; without it only the events report progress.
            Message?.DoMeterInit("MDE-Beleg " & MdeBeleg.MdeBelID, MdeBeleg.MdePositionen.Count)
            Dim ok = True
            For Each pos In MdeBeleg.MdePositionen
                ' _hinzufuegen is called before ok is tested, so every position is tried even
                ' after a failure. For the outcomes True, False, True all three are added, and ok
                ' ends as False.
                ok = _hinzufuegen(pos) AndAlso ok
                RaiseEvent MeterUpdate(Me, New TaskMeterUpdateEventArgs(1))
                Message?.DoMeterUpdate()
            Next
            RaiseEvent MeterRemove(Me, EventArgs.Empty)
            Message?.DoMeterRemove()
            ' Saves when every position was accepted, or when TrotzWarnungSpeichern is set.
            ' Results are collected only if the save succeeds.
            If (ok OrElse TrotzWarnungSpeichern) AndAlso _speichern(AutoVerarbeiten) Then BelegResults.AddRange(_ergebnisse())
            ' Raised whether or not anything was saved.
            RaiseEvent StatusReset(Me, EventArgs.Empty)
        End Sub

    End Class

End Namespace
