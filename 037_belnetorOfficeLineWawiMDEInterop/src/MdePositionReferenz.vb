' Wraps a belnetor MdePositionReferenz for COM; it sits in the middle of the MDE position tree.
' Its parent is an MdeBelegPosition, and it creates and exposes child batch (Charge), serial
' number and pallet references through the addMdePosition methods and the oMdePosRef properties.
' Scalar properties forward straight to the inner object. Object-valued members return Nothing
' when the inner member is Nothing, and otherwise a newly created interop wrapper, so COM never
' receives the belnetor types directly. Incoming interop objects are unwrapped with DirectCast and
' GetRealObject, which ties those methods to the concrete wrapper classes of this library.
Imports belnetor.OfficeLine.Wawi.MDE, Sagede.OfficeLine.Interop90, Sagede.OfficeLine.Wawi.LagerEngine.Interop90

''' <summary>
''' These attributes give COM a fixed ProgId and Guid and _MdePositionReferenz as the default
''' interface. ClassInterfaceType.None means no class interface is generated beyond it.
''' </summary>
<System.Runtime.InteropServices.ProgId("belteBex.MdePositionReferenz"), _
System.Runtime.InteropServices.ComDefaultInterface(GetType(belteBex._MdePositionReferenz)), _
System.Runtime.InteropServices.Guid("575afbe9-77b8-4fab-89dc-15df3d2288a0"), _
System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
Public Class MdePositionReferenz
    Implements belteBex.MdePositionReferenz

#Region "Members"
    ''' <summary>
    ''' The inner reference object behind every member. It is set only in the constructors and
    ''' handed out by GetRealObject.
    ''' </summary>
    Private _realObject As belnetor.OfficeLine.Wawi.MDE.MdePositionReferenz

#End Region

#Region "Constructor"

    ''' <summary>
    ''' The public parameterless constructor is what COM uses to create the object, and it starts
    ''' from a new, empty inner reference.
    ''' </summary>
    Public Sub New()

        MyBase.New()

        'Instanzieren Sie hier das Realobjekt
        _realObject = New belnetor.OfficeLine.Wawi.MDE.MdePositionReferenz

    End Sub

    ''' <summary>
    ''' Used by wrappers such as MdeBelegPosition-related code to expose an existing inner reference
    ''' without copying it. A Nothing argument makes every later member throw a
    ''' NullReferenceException.
    ''' </summary>
    Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.MDE.MdePositionReferenz)

        MyBase.New()

        'Wird dieser Konstruktor aufgerufen, liegt das Realobjekt bereits 
        'instanziert vor!
        _realObject = realObject

    End Sub

#End Region

#Region "MustOverrides"

    ''' <summary>
    ''' MdePositionRefCh.SetParent and MdePositionRefPal.SetParent call this after casting their
    ''' argument, so that they can attach the inner reference as the parent of their inner child.
    ''' </summary>
    Public Function GetRealObject() As belnetor.OfficeLine.Wawi.MDE.MdePositionReferenz Implements belteBex.MdePositionReferenz.GetRealObject

        'RealObjekt zurückgeben
        Return Me._realObject

    End Function


    ''' <summary>
    ''' Liefert eine Referenz auf die übergeordnete Position.
    ''' </summary>
    Public ReadOnly Property oParent() As belteBex.MdeBelegPosition Implements belteBex.MdePositionReferenz.oParent
        Get
            ' The parent is an MdeBelegPosition, one level above. A new wrapper is created on each
            ' read, and Nothing is returned when no parent is set.
            If Me._realObject.Parent Is Nothing Then
                Return Nothing
            Else
                Return New MdeBelegPosition(Me._realObject.Parent)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Liefert die eindeutige ID der Worker Machine zurueck.
    ''' </summary>
    Public ReadOnly Property sMachineID() As String Implements belteBex.MdePositionReferenz.sMachineID
        Get
            Return Me._realObject.MachineID
        End Get
    End Property

    ''' <summary>
    ''' Liefert die eindeutige ID einer Sitzung auf einer Worker Machine zurueck.
    ''' </summary>
    Public ReadOnly Property lSessionID() As Integer Implements belteBex.MdePositionReferenz.lSessionID
        Get
            Return Me._realObject.SessionId
        End Get
    End Property

    ''' <summary>
    ''' Liefert die eindeutige ID des Zughoerigen Beleges zurueck.
    ''' </summary>
    Public ReadOnly Property sMdeBelID() As String Implements belteBex.MdePositionReferenz.sMdeBelID
        Get
            ' The document id is exposed as a string; bLoad expects this string form and parses it
            ' back into a Long.
            Return Me._realObject.MdeBelID.ToString
        End Get
    End Property

    ''' <summary>
    ''' Liefert die eindeutige ID der zugehoerigen Position zurueck.
    ''' </summary>
    Public ReadOnly Property lMdeBelPosId() As Integer Implements belteBex.MdePositionReferenz.lMdeBelPosId
        Get
            Return Me._realObject.MdeBelPosId
        End Get
    End Property

    ''' <summary>
    ''' Liefert die fortlaufende Nummer der Änderungspaketes.
    ''' </summary>
    Public ReadOnly Property glAenderungsNr() As Integer Implements belteBex.MdePositionReferenz.glAenderungsNr
        Get
            Return Me._realObject.AenderungsNummer
        End Get
    End Property

    ''' <summary>
    ''' The reference type is a string, while nTyp further down is a Short. Both are forwarded
    ''' independently, and this class does not keep them in step.
    ''' </summary>
    Public Property sReferenzTyp() As String Implements belteBex.MdePositionReferenz.sReferenzTyp
        Get
            Return Me._realObject.ReferenzTyp
        End Get
        Set(ByVal Value As String)
            Me._realObject.ReferenzTyp = Value
        End Set
    End Property

    Public Property sReferenznummer() As String Implements belteBex.MdePositionReferenz.sReferenznummer
        Get
            Return Me._realObject.Referenznummer
        End Get
        Set(ByVal Value As String)
            Me._realObject.Referenznummer = Value
        End Set
    End Property
    ''' <summary>
    ''' Liefert bzw. setzt die eindeutige ID des Referenzierten Beleges zurueck.
    ''' </summary>
    Public Property lReferenzBelId() As Integer Implements belteBex.MdePositionReferenz.lReferenzBelId
        Get
            ' Setters in this region write straight to the inner object without any check on range
            ' or consistency between ids.
            Return Me._realObject.ReferenzBelId
        End Get
        Set(ByVal Value As Integer)
            Me._realObject.ReferenzBelId = Value
        End Set
    End Property

    Public Property lReferenzBelPosId() As Integer Implements belteBex.MdePositionReferenz.lReferenzBelPosId
        Get
            Return Me._realObject.ReferenzBelPosId
        End Get
        Set(ByVal Value As Integer)
            Me._realObject.ReferenzBelPosId = Value
        End Set
    End Property

    ''' <summary>
    ''' Liefert bzw. setzt die eindeutige ID der Stücklistenposition auf welches sich diese Position bezieht.
    ''' </summary>
    Public Property lReferenzBelPosStId() As Integer Implements belteBex.MdePositionReferenz.lReferenzBelPosStId
        Get
            Return Me._realObject.ReferenzBelPosStId
        End Get
        Set(ByVal Value As Integer)
            Me._realObject.ReferenzBelPosStId = Value
        End Set
    End Property

    ''' <summary>
    ''' Menge, MengeBasis and MengeVerarbeitet are three separate quantities. Nothing here derives
    ''' one from another or limits one by another.
    ''' </summary>
    Public Property cMenge() As Decimal Implements belteBex.MdePositionReferenz.cMenge
        Get
            Return Me._realObject.Menge
        End Get
        Set(ByVal Value As Decimal)
            Me._realObject.Menge = Value
        End Set
    End Property
    ''' <summary>
    ''' Liefert bzw. setzt die geplante Menge einer referenzierten Position zurueck.
    ''' </summary>
    Public Property cMengeBasis() As Decimal Implements belteBex.MdePositionReferenz.cMengeBasis
        Get
            Return Me._realObject.MengeBasis
        End Get
        Set(ByVal Value As Decimal)
            Me._realObject.MengeBasis = Value
        End Set
    End Property

    Public Property cMengeVerarbeitet() As Decimal Implements belteBex.MdePositionReferenz.cMengeVerarbeitet
        Get
            Return Me._realObject.MengeVerarbeitet
        End Get
        Set(ByVal Value As Decimal)
            Me._realObject.MengeVerarbeitet = Value
        End Set
    End Property
    ''' <summary>
    ''' Liefert bzw. setzt den beifuegungs Punkt zu.
    ''' Danach kann freistehend eine Beifügungspoition ohne ID erfasst werden.
    ''' </summary>
    Public Property lVorPosId() As Integer Implements belteBex.MdePositionReferenz.lVorPosId
        Get
            ' Forwarded unchanged; any meaning of zero or of a missing predecessor position is
            ' left to the inner object.
            Return Me._realObject.VorPosId
        End Get
        Set(ByVal Value As Integer)
            Me._realObject.VorPosId = Value
        End Set
    End Property
    ''' <summary>
    ''' COM Date values map directly to .NET Date, so the delivery date passes through without
    ''' conversion.
    ''' </summary>
    Public Property dtLiefertermin() As Date Implements belteBex.MdePositionReferenz.dtLiefertermin
        Get
            Return Me._realObject.Liefertermin
        End Get
        Set(ByVal Value As Date)
            Me._realObject.Liefertermin = Value
        End Set
    End Property
    ''' <summary>
    ''' Die hier referenzierte Kostenstelle.
    ''' </summary>
    Public Property sKostenstelle() As String Implements belteBex.MdePositionReferenz.sKostenstelle
        Get
            Return Me._realObject.Kostenstelle
        End Get
        Set(ByVal Value As String)
            Me._realObject.Kostenstelle = Value
        End Set
    End Property
    ''' <summary>
    ''' Der hier referenzierte Kostenträger.
    ''' </summary>
    Public Property sKostentraeger() As String Implements belteBex.MdePositionReferenz.sKostentraeger
        Get
            Return Me._realObject.Kostentraeger
        End Get
        Set(ByVal Value As String)
            Me._realObject.Kostentraeger = Value
        End Set
    End Property

    ''' <summary>
    ''' This flag is set independently of cMengeVerarbeitet; changing one does not change the other
    ''' here.
    ''' </summary>
    Public Property bIstVerarbeitet() As Boolean Implements belteBex.MdePositionReferenz.bIstVerarbeitet
        Get
            Return Me._realObject.IstVerarbeitet
        End Get
        Set(ByVal Value As Boolean)
            Me._realObject.IstVerarbeitet = Value
        End Set
    End Property

    ''' <summary>
    ''' Liefert bzw. setzt die eindeutige ID des Kundenauftrags.
    ''' </summary>
    Public Property lBelIdKHK() As Integer Implements belteBex.MdePositionReferenz.lBelIdKHK
        Get
            ' The three KHK members (id, number, position id) are separate fields. Setting one
            ' neither looks up nor updates the others.
            Return Me._realObject.BelIdKHK
        End Get
        Set(ByVal Value As Integer)
            Me._realObject.BelIdKHK = Value
        End Set
    End Property

    Public Property sBelegnummerKHK() As String Implements belteBex.MdePositionReferenz.sBelegnummerKHK
        Get
            Return Me._realObject.BelegnummerKHK
        End Get
        Set(ByVal Value As String)
            Me._realObject.BelegnummerKHK = Value
        End Set
    End Property
    ''' <summary>
    ''' Liefert bzw. setzt die eindeutige ID der Kundenauftragsposition.
    ''' </summary>
    Public Property lBelPosIdKHK() As Integer Implements belteBex.MdePositionReferenz.lBelPosIdKHK
        Get
            Return Me._realObject.BelPosIdKHK
        End Get
        Set(ByVal Value As Integer)
            Me._realObject.BelPosIdKHK = Value
        End Set
    End Property

    ''' <summary>
    ''' Liefert bzw. setzt den Typ der Referenz.
    ''' </summary>
    Public Property nTyp() As Short Implements belteBex.MdePositionReferenz.nTyp
        Get
            Return Me._realObject.Typ
        End Get
        Set(ByVal Value As Short)
            Me._realObject.Typ = Value
        End Set
    End Property
    Public Property sRowGuid() As String Implements belteBex.MdePositionReferenz.sRowGuid
        Get
            Return Me._realObject.RowGuid
        End Get
        Set(ByVal Value As String)
            Me._realObject.RowGuid = Value
        End Set
    End Property

    ''' <summary>
    ''' Lieter die Chargen für eine Position zurück.
    ''' </summary>
    Public ReadOnly Property colChargen() As OLAbfILager90.ChargenEintraege Implements belteBex.MdePositionReferenz.colChargen
        Get
            ' Returns a read view of the inner Chargen as a ChargenEintragCollection, or Nothing
            ' when the inner object has none. This is a different inner member from
            ' MdePosRefChargen below.
            If Me._realObject.Chargen Is Nothing Then
                Return Nothing
            Else
                Return New ChargenEintragCollection(Me._realObject.Chargen)
            End If
        End Get
    End Property
    ''' <summary>
    ''' Lieter die Seriennummern für eine Position zurück.
    ''' </summary>
    Public ReadOnly Property colSeriennummern() As OLAbfILager90.SeriennummernEintraege Implements belteBex.MdePositionReferenz.colSeriennummern
        Get
            ' Like colChargen, but for serial numbers: it wraps the inner Seriennummern in a new
            ' SeriennummernEintragCollection on each read.
            If Me._realObject.Seriennummern Is Nothing Then
                Return Nothing
            Else
                Return New SeriennummernEintragCollection(Me._realObject.Seriennummern)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Schnittstelle für die Speicherung und Verwaltung von Seriennummern einer Position.
    ''' </summary>
    Public ReadOnly Property oMdePosRefSeriennummern() As belteBex.MdePosRefSNummern Implements belteBex.MdePositionReferenz.oMdePosRefSeriennummern
        Get
            ' The management objects for serial numbers, batches and pallets are each wrapped anew
            ' on every read, or returned as Nothing when the inner member is Nothing.
            If Me._realObject.MdePosRefSeriennummern Is Nothing Then
                Return Nothing
            Else
                Return New MdePosRefSNummern(Me._realObject.MdePosRefSeriennummern)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Schnittstelle für die Speicherung und Verwaltung von Chargen einer Position.
    ''' </summary>
    Public ReadOnly Property oMdePosRefChargen() As belteBex.MdePosRefChargen Implements belteBex.MdePositionReferenz.oMdePosRefChargen
        Get
            If Me._realObject.MdePosRefChargen Is Nothing Then
                Return Nothing
            Else
                Return New MdePosRefChargen(Me._realObject.MdePosRefChargen)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Schnittstelle für die Speicherung und Verwaltung von Paletten einer Position.
    ''' </summary>
    Public ReadOnly Property oMdePosRefPaletten() As belteBex.MdePosRefPaletten Implements belteBex.MdePositionReferenz.oMdePosRefPaletten
        Get
            If Me._realObject.MdePosRefPaletten Is Nothing Then
                Return Nothing
            Else
                Return New MdePosRefPaletten(Me._realObject.MdePosRefPaletten)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Definiert die eine Collection von Fehlern welche bei einer Operation dem Anwender gemeldet werden.
    ''' </summary>
    Public ReadOnly Property oErrors() As OLSysIInterop90.ErrorCollection Implements belteBex.MdePositionReferenz.oErrors
        Get
            ' If the inner error container is not an ApplicationStateInfo, the DirectCast throws
            ' an InvalidCastException; otherwise a new ErrorCollection is built on each read.
            If Me._realObject.Errors Is Nothing Then
                Return Nothing
            Else
                Return New Sagede.OfficeLine.Interop90.ErrorCollection(DirectCast(Me._realObject.Errors, Sagede.OfficeLine.Shared.ApplicationStateInfo))
            End If
        End Get
    End Property

    Public ReadOnly Property istFehler() As Boolean Implements belteBex.MdePositionReferenz.istFehler
        Get
            Return Me._realObject.IstFehler
        End Get
    End Property

    Public ReadOnly Property istWarnung() As Boolean Implements belteBex.MdePositionReferenz.istWarnung
        Get
            Return Me._realObject.IstWarnung
        End Get
    End Property

    ''' <summary>
    ''' The separator goes to the inner object unchanged and defaults to vbNewLine when omitted;
    ''' sFehler behaves the same way.
    ''' </summary>
    Public ReadOnly Property sWarnungen(Optional ByVal del As String = vbNewLine) As String Implements belteBex.MdePositionReferenz.sWarnungen
        Get
            Return Me._realObject.Warnungen(del)
        End Get
    End Property

    Public ReadOnly Property sFehler(Optional ByVal del As String = vbNewLine) As String Implements belteBex.MdePositionReferenz.sFehler
        Get
            Return Me._realObject.Fehler(del)
        End Get
    End Property

    ''' <summary>
    ''' Unlike the child references, which clear only their own errors, this call passes a flag that
    ''' lets the inner object also clear the errors of its child objects.
    ''' </summary>
    Public Sub ClearFehler(ByVal unterobjekte As Boolean) Implements belteBex.MdePositionReferenz.ClearFehler
        Me._realObject.ClearFehler(unterobjekte)
    End Sub

    ''' <summary>
    ''' The serial number is passed through HandleString and the inner object creates the child.
    ''' Nothing is returned when the inner Add gives Nothing. Otherwise the returned wrapper acts on
    ''' the same inner child, so values set on it change that child.
    ''' </summary>
    Public Function addMdePositionSeriennummer(ByVal serienNummer As String) As belteBex.MdePositionRefSn Implements belteBex.MdePositionReferenz.addMdePositionSeriennummer
        Sagede.Core.Tools.COMInteropHelper.HandleString(serienNummer)
        Dim posRefSn As belnetor.OfficeLine.Wawi.MDE.MdePositionRefSn = Me._realObject.AddMdePositionSeriennummer(serienNummer)
        If posRefSn Is Nothing Then
            Return Nothing
        Else
            Return New MdePositionRefSn(posRefSn)
        End If
    End Function

    ''' <summary>
    ''' Same pattern for a batch: the string is handled, the inner object creates the child, and the
    ''' result is returned as Nothing or as a new MdePositionRefCh around it.
    ''' </summary>
    Public Function addMdePositionCharge(ByVal charge As String) As belteBex.MdePositionRefCh Implements belteBex.MdePositionReferenz.addMdePositionCharge
        Sagede.Core.Tools.COMInteropHelper.HandleString(charge)
        Dim posRefCh As belnetor.OfficeLine.Wawi.MDE.MdePositionRefCh = Me._realObject.AddMdePositionCharge(charge)
        If posRefCh Is Nothing Then
            Return Nothing
        Else
            Return New MdePositionRefCh(posRefCh)
        End If
    End Function

    ''' <summary>
    ''' A pallet is identified by shipping unit and document year; only the string is passed through
    ''' HandleString before the inner Add.
    ''' </summary>
    Public Function addMdePositionPalette(ByVal versandeinheit As String, ByVal belegjahr As Short) As belteBex.MdePositionRefPal Implements belteBex.MdePositionReferenz.addMdePositionPalette
        Sagede.Core.Tools.COMInteropHelper.HandleString(versandeinheit)
        Dim posRefPal As belnetor.OfficeLine.Wawi.MDE.MdePositionRefPal = Me._realObject.AddMdePositionPalette(versandeinheit, belegjahr)
        If posRefPal Is Nothing Then
            Return Nothing
        Else
            Return New MdePositionRefPal(posRefPal)
        End If
    End Function

    Public Function bInitialize(ByVal man As OLSysIInterop90.Mandant) As Boolean Implements belteBex.MdePositionReferenz.bInitialize

        ' man must be the Sagede interop Mandant class; anything else fails the DirectCast, and
        ' Nothing throws on GetRealObject.
        Return Me._realObject.Initialize(DirectCast(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject)

    End Function

    Public Function bDelete(ByVal useOwnTrans As Boolean) As Boolean Implements belteBex.MdePositionReferenz.bDelete

        ' The useOwnTrans flag is forwarded as is, and the result is whatever the inner Delete
        ' reports.
        Return Me._realObject.Delete(useOwnTrans)

    End Function

    ''' <summary>
    ''' Unlike the child references, this bLoad takes no id of its own below the position id; it
    ''' loads by machine, session, document and position plus the referenced ids.
    ''' </summary>
    Public Function bLoad(ByVal machId As String, _
                          ByVal sessionID As Integer, _
                          ByVal belegID As String, _
                          ByVal belPosID As Integer, _
                          ByVal referenzBelPosId As Integer, _
                          ByVal referenzBelPosStId As Integer, _
                          ByVal lSaveMode As belteBex.MDE_SAVE_MODE, _
                          ByVal aenderungsNummer As Integer) As Boolean Implements belteBex.MdePositionReferenz.bLoad
        Sagede.Core.Tools.COMInteropHelper.HandleString(machId)
        Sagede.Core.Tools.COMInteropHelper.HandleString(belegID)
        Dim belegIDAsLong As Long
        ' For example, "987" parses to 987. An empty, non-numeric or out-of-range string throws an
        ' ArgumentException, so the inner Load only ever receives a parsed Long.
        If Long.TryParse(belegID, belegIDAsLong) = False Then
            Throw New ArgumentException("belegID")
        End If
        Return Me._realObject.Load(machId, sessionID, belegIDAsLong, belPosID, referenzBelPosId, referenzBelPosStId, lSaveMode, aenderungsNummer)
    End Function

    Public Function bSave(ByVal lSaveMode As belteBex.MDE_SAVE_MODE, ByVal aenderungsNummer As Integer) As Boolean Implements belteBex.MdePositionReferenz.bSave

        Return Me._realObject.Save(lSaveMode, aenderungsNummer)

    End Function

    Public Sub Clear() Implements belteBex.MdePositionReferenz.Clear

        Me._realObject.Clear()

    End Sub
    ''' <summary>
    ''' source must be this interop class for the DirectCast. deepCopy and onlyInfos are passed to
    ''' the inner CopyValues in that order.
    ''' </summary>
    Public Sub CopyValues(ByVal source As belteBex.MdePositionReferenz, ByVal deepCopy As Boolean, ByVal onlyInfos As Boolean) Implements belteBex.MdePositionReferenz.CopyValues

        Me._realObject.CopyValues(DirectCast(source, MdePositionReferenz).GetRealObject, deepCopy, onlyInfos)

    End Sub
    Public Function bEqual(ByVal posRef As belteBex.MdePositionReferenz) As Boolean Implements belteBex.MdePositionReferenz.bEqual

        ' The comparison is made on the two inner objects, so two different wrappers around equal
        ' references can compare equal.
        Return Me._realObject.Equal(DirectCast(posRef, MdePositionReferenz).GetRealObject)

    End Function
    Public Sub SetParent(ByVal parent As belteBex.MdeBelegPosition) Implements belteBex.MdePositionReferenz.SetParent

        ' parent must be the MdeBelegPosition interop class so that its real object can be set as
        ' the inner parent.
        Me._realObject.SetParent(DirectCast(parent, MdeBelegPosition).GetRealObject)

    End Sub

    Public Sub Dispose() Implements belteBex.MdePositionReferenz.Dispose

        Me._realObject.Dispose()

    End Sub

    ''' <summary>
    ''' Returns Nothing when the inner object yields no storage position; otherwise it wraps the
    ''' result in a new AbfLagerPosition for the LagerEngine interop.
    ''' </summary>
    Public Function goConvert2LagerPos() As OLAbfILager90.clsAbfLagerPosition Implements belteBex.MdePositionReferenz.goConvert2LagerPos
        If Me._realObject.ToLagerPos Is Nothing Then Return Nothing
        Return New Sagede.OfficeLine.Wawi.LagerEngine.Interop90.AbfLagerPosition(Me._realObject.ToLagerPos)
    End Function
#End Region

End Class
