''' <summary>
''' Exposes a .NET MdeBuildKomm object to COM clients by wrapping one inner instance that every
''' member reads from or forwards to. Scalar properties pass values straight through, and object
''' properties wrap the inner result in an interop class, or return Nothing when the inner value is
''' Nothing. Methods do the reverse: they unwrap interop arguments to their inner objects before
''' delegating. Progress and status events from the inner object are re-raised with plain string and
''' integer arguments instead of event-args objects.
''' </summary>
<System.Runtime.InteropServices.ProgId("belteBex.MdeBuildKomm")>
<System.Runtime.InteropServices.ComDefaultInterface(GetType(belteBex._MdeBuildKomm))>
<System.Runtime.InteropServices.ComSourceInterfaces(GetType(belteBex.__MdeBuildKomm))>
<System.Runtime.InteropServices.Guid("aa3ee091-eb90-4d18-a1df-0ea14e68886e")>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)>
Public Class MdeBuildKomm
    Implements belteBex.MdeBuildKomm

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below bind to it. Assigning a new object to this
    ''' field detaches the handlers from the old instance and attaches them to the new one, so both
    ''' constructors get event forwarding automatically.
    ''' </summary>
    Private WithEvents _realObject As belnetor.OfficeLine.Wawi.MDE.MdeBuildKomm
    Public Event MeterInit(sText As String, lCount As Integer)
    ''' <summary>
    ''' Private event that satisfies the MeterInit member of the COM source interface with the
    ''' delegate type that interface requires.
    ''' </summary>
    Private Event MeterInit1 As belteBex.__MdeBuildKomm_MeterInitEventHandler Implements belteBex.__MdeBuildKomm_Event.MeterInit
    ''' <summary>
    ''' Flattens TaskMeterInitEventArgs into its message and step count. For example, an inner meter
    ''' started with MaxSteps 50 is re-raised as MeterInit(text, 50).
    ''' </summary>
    Private Sub _realObject_MeterInit(sender As Object, e As Sagede.OfficeLine.Engine.TaskMeterInitEventArgs) Handles _realObject.MeterInit
        RaiseEvent MeterInit(e.Message, e.MaxSteps)
    End Sub
    Public Event MeterUpdate()
    Private Event MeterUpdate1 As belteBex.__MdeBuildKomm_MeterUpdateEventHandler Implements belteBex.__MdeBuildKomm_Event.MeterUpdate
    ''' <summary>
    ''' The update args are dropped, so listeners only learn that one step passed and must count the
    ''' steps themselves against lCount.
    ''' </summary>
    Private Sub _realObject_MeterUpdate(sender As Object, e As Sagede.OfficeLine.Engine.TaskMeterUpdateEventArgs) Handles _realObject.MeterUpdate
        RaiseEvent MeterUpdate()
    End Sub
    Public Event MeterRemove()
    Private Event MeterRemove1 As belteBex.__MdeBuildKomm_MeterRemoveEventHandler Implements belteBex.__MdeBuildKomm_Event.MeterRemove
    Private Sub _realObject_MeterRemove(sender As Object, e As EventArgs) Handles _realObject.MeterRemove
        RaiseEvent MeterRemove()
    End Sub
    Public Event StatusInit(sText As String)
    Private Event StatusInit1 As belteBex.__MdeBuildKomm_StatusInitEventHandler Implements belteBex.__MdeBuildKomm_Event.StatusInit
    ''' <summary>
    ''' The inner StatusSet event is re-raised under the name StatusInit, and only its message text
    ''' is kept.
    ''' </summary>
    Private Sub _realObject_StatusInit(sender As Object, e As Sagede.OfficeLine.Engine.TaskStatusSetEventArgs) Handles _realObject.StatusSet
        RaiseEvent StatusInit(e.Message)
    End Sub
    Public Event StatusRemove()
    Private Event StatusRemove1 As belteBex.__MdeBuildKomm_StatusRemoveEventHandler Implements belteBex.__MdeBuildKomm_Event.StatusRemove
    ''' <summary>
    ''' The inner StatusReset event maps to StatusRemove, pairing with StatusInit above.
    ''' </summary>
    Private Sub _realObject_StatusRemove(sender As Object, e As EventArgs) Handles _realObject.StatusReset
        RaiseEvent StatusRemove()
    End Sub

    ''' <summary>
    ''' A parameterless constructor is needed for COM activation through the ProgId. It creates a
    ''' fresh inner object owned by this wrapper.
    ''' </summary>
    Public Sub New()
        _realObject = New belnetor.OfficeLine.Wawi.MDE.MdeBuildKomm
    End Sub

    ''' <summary>
    ''' Wraps an existing inner instance, so this wrapper and other .NET code share the same state
    ''' and events.
    ''' </summary>
    Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.MDE.MdeBuildKomm)
        Me._realObject = realObject
    End Sub

    ''' <summary>
    ''' Lets other interop wrappers recover the inner object, the same unwrapping pattern that
    ''' bInitialize applies to its arguments.
    ''' </summary>
    Public Function GetRealObject() As belnetor.OfficeLine.Wawi.MDE.MdeBuildKomm
        Return _realObject
    End Function

    Public Property nBelegjahr() As Short Implements belteBex.MdeBuildKomm.nBelegjahr
        Get
            Return _realObject.Belegjahr
        End Get
        Set(ByVal Value As Short)
            _realObject.Belegjahr = Value
        End Set
    End Property
    ''' <summary>
    ''' Each read builds a new wrapper around the current inner MdeBeleg. Two reads give distinct
    ''' wrapper objects over the same inner object, and a missing document comes back as Nothing
    ''' rather than as an empty wrapper.
    ''' </summary>
    Public ReadOnly Property oMdeBeleg() As belteBex.MdeBeleg Implements belteBex.MdeBuildKomm.oMdeBeleg
        Get
            If _realObject.MdeBeleg Is Nothing Then
                Return Nothing
            Else
                Return New belnetor.OfficeLine.Wawi.MDE.Interop.MdeBeleg(_realObject.MdeBeleg)
            End If
        End Get
    End Property
    ''' <summary>
    ''' Wraps the inner error collection in the platform's Interop90 ErrorCollection so COM callers
    ''' see the platform's COM error type.
    ''' </summary>
    Public ReadOnly Property oErrors() As OLSysIInterop90.ErrorCollection Implements belteBex.MdeBuildKomm.oErrors
        Get
            If _realObject.Errors Is Nothing Then
                Return Nothing
            Else
                Return New Sagede.OfficeLine.Interop90.ErrorCollection(_realObject.Errors)
            End If
        End Get
    End Property
    Public ReadOnly Property oMdeBelegHelper() As belteBex.MdeBelegHelper Implements belteBex.MdeBuildKomm.oMdeBelegHelper
        Get
            If _realObject.MdeBelegHelper Is Nothing Then
                Return Nothing
            Else
                Return New belnetor.OfficeLine.Wawi.MDE.Interop.MdeBelegHelper(_realObject.MdeBelegHelper)
            End If
        End Get
    End Property
    Public Property bAutoVerarbeiten() As Boolean Implements belteBex.MdeBuildKomm.bAutoVerarbeiten
        Get
            Return _realObject.AutoVerarbeiten
        End Get
        Set(ByVal Value As Boolean)
            _realObject.AutoVerarbeiten = Value
        End Set
    End Property
    Public ReadOnly Property oMdeProtokoll() As belteBex.MdeProtokoll Implements belteBex.MdeBuildKomm.oMdeProtokoll
        Get
            If _realObject.MdeProtokoll Is Nothing Then
                Return Nothing
            Else
                Return New belnetor.OfficeLine.Wawi.MDE.Interop.MdeProtokoll(_realObject.MdeProtokoll)
            End If
        End Get
    End Property
    Public ReadOnly Property bMitPaletten() As Boolean Implements belteBex.MdeBuildKomm.bMitPaletten
        Get
            Return _realObject.MitPaletten
        End Get
    End Property
    Public Property bTrotzWarnungSpeichern() As Boolean Implements belteBex.MdeBuildKomm.bTrotzWarnungSpeichern
        Get
            Return _realObject.TrotzWarnungSpeichern
        End Get
        Set(ByVal Value As Boolean)
            _realObject.TrotzWarnungSpeichern = Value
        End Set
    End Property
    ''' <summary>
    ''' Unlike the palette getters below, this one passes KomBeleg to ObjectFactory.Create without
    ''' first checking it for Nothing. The descriptor string names the target interop assembly and
    ''' type, and the result is typed Object, so callers bind to it late.
    ''' </summary>
    Public ReadOnly Property oKomBeleg() As Object Implements belteBex.MdeBuildKomm.oKomBeleg
        Get
            Dim strPaletten As String = "belnetor.OfficeLine.Wawi.RENROZO.Paletten.Interop, belnetor.OfficeLine.Wawi.RENROZO.Paletten.Interop.abaKomBeleg"
            Return belnetor.OfficeLine.Integration.ObjectFactory.Create(strPaletten, _realObject.KomBeleg)
        End Get
    End Property
    Public ReadOnly Property oQuellPaletten() As Object Implements belteBex.MdeBuildKomm.oQuellPaletten
        Get
            If _realObject.QuellPaletten Is Nothing Then
                Return Nothing
            Else
                ' Source and target palettes use the same descriptor type, so both getters return
                ' the same kind of collection wrapper.
                Dim strPaletten As String = "belnetor.OfficeLine.Wawi.RENROZO.Paletten.Interop, belnetor.OfficeLine.Wawi.RENROZO.Paletten.Interop.abaPaletten"
                Return belnetor.OfficeLine.Integration.ObjectFactory.Create(strPaletten, _realObject.QuellPaletten)
            End If
        End Get
    End Property
    Public ReadOnly Property oZielPaletten() As Object Implements belteBex.MdeBuildKomm.oZielPaletten
        Get
            If _realObject.ZielPaletten Is Nothing Then
                Return Nothing
            Else
                Dim strPaletten As String = "belnetor.OfficeLine.Wawi.RENROZO.Paletten.Interop, belnetor.OfficeLine.Wawi.RENROZO.Paletten.Interop.abaPaletten"
                Return belnetor.OfficeLine.Integration.ObjectFactory.Create(strPaletten, _realObject.ZielPaletten)
            End If
        End Get
    End Property
    Public ReadOnly Property oPrintPaletten() As Object Implements belteBex.MdeBuildKomm.oPrintPaletten
        Get
            If _realObject.PrintPaletten Is Nothing Then
                Return Nothing
            Else
                ' Print palettes use a different descriptor type from the source and target
                ' collections.
                Dim strPaletten As String = "belnetor.OfficeLine.Wawi.RENROZO.Paletten.Interop, belnetor.OfficeLine.Wawi.RENROZO.Paletten.Interop.abaPaletteDruckCol"
                Return belnetor.OfficeLine.Integration.ObjectFactory.Create(strPaletten, _realObject.PrintPaletten)
            End If
        End Get
    End Property
    Public Property lReferenzBelId() As Integer Implements belteBex.MdeBuildKomm.lReferenzBelId
        Get
            Return _realObject.ReferenzBelId
        End Get
        Set(ByVal Value As Integer)
            _realObject.ReferenzBelId = Value
        End Set
    End Property

    ''' <summary>
    ''' Each COM argument is DirectCast to its concrete interop class and unwrapped with
    ''' GetRealObject. An argument implemented by any other class throws InvalidCastException, and
    ''' Nothing throws NullReferenceException on the GetRealObject call. The nBelegjahr and
    ''' bAutoVerarbeiten parameters shadow the properties of the same name and go straight to the
    ''' inner Initialize.
    ''' </summary>
    Public Function bInitialize(ByVal man As OLSysIInterop90.Mandant, ByVal nBelegjahr As Short, ByVal mdeBeleg As belteBex.MdeBeleg, ByVal Errors As OLSysIInterop90.ErrorCollection, ByVal bAutoVerarbeiten As Boolean) As Boolean Implements belteBex.MdeBuildKomm.bInitialize
        Return _realObject.Initialize(DirectCast(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, nBelegjahr, DirectCast(mdeBeleg, belnetor.OfficeLine.Wawi.MDE.Interop.MdeBeleg).GetRealObject(), DirectCast(Errors, Sagede.OfficeLine.Interop90.ErrorCollection).GetRealObject, bAutoVerarbeiten)
    End Function
    ''' <summary>
    ''' The add-in object is forwarded as is, with no unwrapping.
    ''' </summary>
    Public Function bInitBeleg(ByVal addIn As Object) As Boolean Implements belteBex.MdeBuildKomm.bInitBeleg
        Return _realObject.InitBeleg(addIn)
    End Function
    Public Function bKomAddPosition(ByVal mdePos As belteBex.MdeBelegPosition) As Boolean Implements belteBex.MdeBuildKomm.bKomAddPosition
        ' A position must be the concrete interop MdeBelegPosition wrapper so its inner object can
        ' be passed on.
        Return _realObject.KomAddPosition(DirectCast(mdePos, belnetor.OfficeLine.Wawi.MDE.Interop.MdeBelegPosition).GetRealObject())
    End Function
    ''' <summary>
    ''' Both flags are forwarded unchanged. Their effect on validation and transaction handling is
    ''' decided inside the inner KomSaveBeleg.
    ''' </summary>
    Public Function bKomSaveBeleg(ByVal silentValidation As Boolean, ByVal useOwnTransaction As Boolean) As Boolean Implements belteBex.MdeBuildKomm.bKomSaveBeleg
        Return _realObject.KomSaveBeleg(silentValidation, useOwnTransaction)
    End Function
    Public Function bMdeBelegVorbereiten() As Boolean Implements belteBex.MdeBuildKomm.bMdeBelegVorbereiten
        Return _realObject.MdeBelegVorbereiten()
    End Function
    Public Sub SaveErrors() Implements belteBex.MdeBuildKomm.SaveErrors
        _realObject.SaveErrors()
    End Sub
    ''' <summary>
    ''' The enum value comes from the shared type library and is returned without wrapping.
    ''' </summary>
    Public ReadOnly Property lDruckmodusPaletten() As abaIShared90.DruckModusBerichte Implements belteBex.MdeBuildKomm.lDruckmodusPaletten
        Get
            Return _realObject.DruckmodusPaletten
        End Get
    End Property
    Public ReadOnly Property lPalettenDruckJobId() As Integer Implements belteBex.MdeBuildKomm.lPalettenDruckJobId
        Get
            Return _realObject.PalettenDruckJobId
        End Get
    End Property
End Class
