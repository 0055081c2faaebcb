' Engine of the MDE documents (belnetor.OfficeLine.Wawi.MDE): MdeBeleg.
Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdeBeleg

        ''' <summary>
        ''' These meter events are raised by SeriennummernInPalettenEinfuegen only when
        ''' modeProgressbar is nonzero. MeterInit carries the count of MdePositionenAll, and
        ''' MeterUpdate carries the running step, so three positions give updates 1, 2 and 3.
        ''' </summary>
        Public Event MeterInit(sender As Object, e As Sagede.OfficeLine.Engine.TaskMeterInitEventArgs)
        Public Event MeterUpdate(sender As Object, e As Sagede.OfficeLine.Engine.TaskMeterUpdateEventArgs)
        Public Event MeterRemove(sender As Object, e As System.EventArgs)
        Public Event StatusSet(sender As Object, e As Sagede.OfficeLine.Engine.TaskStatusSetEventArgs)
        Public Event StatusReset(sender As Object, e As System.EventArgs)
        ''' <summary>
        ''' MachineID, SessionId and MdeBelID together identify an MDE document: the release loads a
        ''' document by these three in that order. CopyValues takes them over only when onlyInfos is
        ''' False.
        ''' </summary>
        Public Property MachineID As String
        Public Property SessionId As Integer
        Public Property MdeBelID As Long
        ''' <summary>
        ''' Belegjahr survives Clear because Clear saves it and hands it back to Initialize.
        ''' CopyValues copies it only when onlyInfos is False.
        ''' </summary>
        Public Property Belegjahr As Short
        Public Property LadungstraegerContainer As Object
        Public Property InBearbeitung As String
        Public Property MdeMasterbeleg As Object
        Public Property AenderungsNummer As Integer
        ''' <summary>
        ''' Meldungsliste returns this object, so MeldungenLeeren and Fehler act on it. The pallet
        ''' step appends error 5 here, and a failed release adds its summary to the protocol text.
        ''' </summary>
        Public Property Errors As Sagede.OfficeLine.Shared.ApplicationStateInfo
        Public Property MdeBelegKennzeichen As String
        Public Property MdeBelegArt As String
        Public Property Belegkennzeichen As String
        Public Property Belegart As String
        Public Property VorgangID As Integer
        Public Property LagerJobID As Integer
        Public Property FarbeID As Integer
        Public Property Empfaenger As String
        Public Property EmpfaengerILN As String
        Public Property Belegdatum As Date
        Public Property MdeErfasser As String
        Public Property Bearbeiter As String
        Public Property Kostenstelle As String
        Public Property Kostentraeger As String
        Public Property Memo As String
        ''' <summary>
        ''' Neither CopyValues nor Equal touches the status fields.
        ''' </summary>
        Public Property lStatus As MdeEnum.MDE_BELEG_STATUS
        Public Property Statusbearbeiter As String
        Public Property Statusdatum As Date
        Public Property Bestellnummer As String
        Public Property ReferenzTyp As String
        Public Property Referenznummer As String
        Public Property ReferenzBelId As Integer
        Public Property BelIdKHK As Integer
        Public Property BelegnummerKHK As String
        Public Property IstSollBeleg As Boolean
        Public Property IstMdeFolgebeleg As Boolean
        Public Property RowGuid As String
        ''' <summary>
        ''' MdePositionen is the subset that is built. addPosition adds to both lists, the release
        ''' with POS_AUSWAHL removes positions only from this one, and SaveFehler, Equal and Dispose
        ''' work on MdePositionenAll.
        ''' </summary>
        Public Property MdePositionen As MdePositionen
        Public Property TransportEinheit As String
        Public Property TransporteinheitSchliessen As Boolean
        Public Property Liefertermin As Date
        Public Property IstVerarbeitet As Boolean
        Public Property IstBearbeitet As Boolean
        Public Property FaBelID As Integer
        Public Property Projektnummer As String
        Public Property ProjektMatchcode As String
        Public Property Endtermin As Date
        Public Property AutoFreigabe As Boolean
        Public Property IstSammelbeleg As Boolean
        Public Property DefaultZiellagerplatzID As Integer
        Public Property Matchcode As String
        Public Property ZielbelegDrucken As Short
        ''' <summary>
        ''' Dispose disposes the semaphore only when it is IDisposable and then sets it to Nothing.
        ''' The release fills it through LockSemaphore.
        ''' </summary>
        Public Property Semaphore As Object
        ''' <summary>
        ''' Leeren sets this to Nothing, so Clear creates a new collection. Otherwise
        ''' UserDefinedProperty would fail afterwards.
        ''' </summary>
        Public Property UserProperties As New Sagede.OfficeLine.Engine.UserDefinedFieldCollection
        ''' <summary>
        ''' addPosition numbers a new position as the highest MdeBelPosId plus one: IDs 1, 2 and 5
        ''' give 6, and an empty list gives 1. Leeren sets this to Nothing, and Clear recreates it.
        ''' </summary>
        Public Property MdePositionenAll As New List(Of MdeBelegPosition)
        ''' <summary>
        ''' Leeren skips this property because it has an index parameter. Values are read and
        ''' written through the UserProperties entry of that name.
        ''' </summary>
        Public Property UserDefinedProperty(name As String) As Object
            Get
                Return UserProperties(name).Value
            End Get
            Set(value As Object)
                UserProperties(name).Value = value
            End Set
        End Property
        Public Property MdeSollbeleg As Object
        Public Property DcmProperties As Sagede.OfficeLine.Shared.ParameterBag
        Public Property Eigenschaften As MdeObjektEigenschaften

    End Class

End Namespace
