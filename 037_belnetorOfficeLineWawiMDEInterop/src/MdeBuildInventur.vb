' Wraps an inner object of the same class name from another namespace in a COM-visible class,
' forwarding each property and call to it. Arguments arriving as COM interop interfaces are cast
' to their concrete wrapper classes and unwrapped before they reach the inner object, while
' results going out are wrapped anew. Progress and status events of the inner object are raised
' again as simpler public events for COM clients. Either constructor must run first, since every
' member dereferences the wrapped instance.
Imports OLSysIInterop90
Imports belteBex
Imports system.runtime.interopservices
Imports belnetor.OfficeLine.Shared.exceptions

<progid("belteBex.MdeBuildInventur"), _
	comdefaultinterface(GetType(belteBex._MdeBuildInventur)), _
	comsourceinterfaces(GetType(belteBex.__MdeBuildInventur)), _
	guid("9181EBFD-4BF3-4ab2-9E98-8468E76441F4"), _
	classinterface(ClassInterfaceType.None) _
> Public Class MdeBuildInventur
    Implements belteBex.MdeBuildInventur

    ''' <summary>
    ''' Declared WithEvents so that any assignment, in either constructor, attaches the Handles
    ''' methods below to the new instance.
    ''' </summary>
    Private WithEvents _realObject As Global.belnetor.OfficeLine.Wawi.MDE.MdeBuildInventur

    Sub New()
        _realObject = New Global.belnetor.OfficeLine.Wawi.MDE.MdeBuildInventur
    End Sub

    'Alternativer Konstruktor, um ein Realobjekt mit bereits gesetzten Eigenschaften übergeben zu können
    Sub New(ByVal realObject As Global.belnetor.OfficeLine.Wawi.MDE.MdeBuildInventur)
        ' The caller's instance itself is stored, so later changes made through either reference
        ' are seen by both.
        _realObject = realObject
    End Sub

    ''' <summary>
    ''' Lets other wrappers unwrap this one, the same way bInitialize unwraps its own arguments.
    ''' </summary>
    Function GetRealObject() As Global.belnetor.OfficeLine.Wawi.MDE.MdeBuildInventur
        Return _realObject
    End Function

    Property nBelegjahr() As Short Implements _MdeBuildInventur.nBelegjahr
        Get
            Return _realObject.Belegjahr
        End Get

        Set(ByVal lNewValue As Short)
            _realObject.Belegjahr = lNewValue
        End Set

    End Property

    Function bInitialize(ByVal man As Mandant, ByVal nBelegjahr As Short, ByVal mdeBeleg As belteBex.MdeBeleg, ByVal Errors As OLSysIInterop90.ErrorCollection, ByVal bAutoVerarbeiten As Boolean) As Boolean Implements _MdeBuildInventur.bInitialize
        ' Each CType expects the concrete wrapper class. A different implementation of the same
        ' COM interface raises an InvalidCastException before the inner Initialize runs.
        Return _realObject.Initialize(CType(man, Global.Sagede.OfficeLine.Interop90.Mandant).GetRealObject, nBelegjahr, CType(mdeBeleg, MdeBeleg).GetRealObject(), CType(Errors, Global.Sagede.OfficeLine.Interop90.ErrorCollection).GetRealObject, bAutoVerarbeiten)
    End Function

    ReadOnly Property oErrors() As OLSysIInterop90.ErrorCollection Implements _MdeBuildInventur.oErrors
        Get
            ' A fresh wrapper is built on every read, so two reads return distinct objects over
            ' the same inner collection.
            Return New Global.belnetor.OfficeLine.Shared.Interop.ErrorCollection(_realObject.Errors)
        End Get
    End Property

    Property bAutoVerarbeiten() As Boolean Implements _MdeBuildInventur.bAutoVerarbeiten
        Get
            Return _realObject.AutoVerarbeiten
        End Get

        Set(ByVal bNewValue As Boolean)
            _realObject.AutoVerarbeiten = bNewValue
        End Set
    End Property

    ReadOnly Property oMdeProtokoll() As belteBex.MdeProtokoll Implements _MdeBuildInventur.oMdeProtokoll
        Get
            ' Likewise wrapped anew on each read.
            Return New MdeProtokoll(_realObject.MdeProtokoll)
        End Get
    End Property

#Region "Events"

    ''' <summary>
    ''' These are the events COM clients receive; each handler below maps one inner event to one of
    ''' them.
    ''' </summary>
    Public Event MeterInit(ByVal sText As String, ByVal lCount As Integer)
    Public Event MeterUpdate()
    Public Event MeterRemove()
    Public Event StatusInit(ByVal sText As String)
    Public Event StatusRemove()

    Private Event MeterInit1 As belteBex.__MdeBuildInventur_MeterInitEventHandler Implements __MdeBuildInventur_Event.MeterInit
    Private Event MeterUpdate1 As belteBex.__MdeBuildInventur_MeterUpdateEventHandler Implements __MdeBuildInventur_Event.MeterUpdate
    Private Event MeterRemove1 As belteBex.__MdeBuildInventur_MeterRemoveEventHandler Implements __MdeBuildInventur_Event.MeterRemove
    Private Event StatusInit1 As belteBex.__MdeBuildInventur_StatusInitEventHandler Implements __MdeBuildInventur_Event.StatusInit
    Private Event StatusRemove1 As belteBex.__MdeBuildInventur_StatusRemoveEventHandler Implements __MdeBuildInventur_Event.StatusRemove

    Private Sub _realObject_MeterInit(ByVal sender As Object, ByVal e As Global.Sagede.OfficeLine.Engine.TaskMeterInitEventArgs) Handles _realObject.MeterInit
        ' Only the message and step count are passed on. For example, an inner start with MaxSteps
        ' 50 reaches clients as lCount 50.
        RaiseEvent MeterInit(e.Message, e.MaxSteps)
    End Sub
    Private Sub _realObject_MeterUpdate(ByVal sender As Object, ByVal e As Global.Sagede.OfficeLine.Engine.TaskMeterUpdateEventArgs) Handles _realObject.MeterUpdate
        ' The update arguments are dropped, so clients receive no details of the step.
        RaiseEvent MeterUpdate()
    End Sub
    Private Sub _realObject_MeterRemove(ByVal sender As Object, ByVal e As System.EventArgs) Handles _realObject.MeterRemove
        RaiseEvent MeterRemove()
    End Sub
    Private Sub _realObject_StatusInit(ByVal sender As Object, ByVal e As Global.Sagede.OfficeLine.Engine.TaskStatusSetEventArgs) Handles _realObject.StatusSet
        ' The inner StatusSet event surfaces under the name StatusInit, and StatusReset below
        ' surfaces as StatusRemove.
        RaiseEvent StatusInit(e.Message)
    End Sub
    Private Sub _realObject_StatusRemove(ByVal sender As Object, ByVal e As System.EventArgs) Handles _realObject.StatusReset
        RaiseEvent StatusRemove()
    End Sub

#End Region

End Class
