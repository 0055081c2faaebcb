Imports belteBex
Imports Sagede.Core.Tools

''' <summary>
''' ClassInterfaceType.None hides the generated class interface, so COM clients see only _MdeBelege,
''' named by ComDefaultInterface; the Guid and ProgId give the identity under which COM creates this
''' class.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)>
<System.Runtime.InteropServices.ComDefaultInterface(GetType(belteBex._MdeBelege))>
<System.Runtime.InteropServices.Guid("E60CF0CA-F4B7-4F28-B533-3F2D15775F44")>
<System.Runtime.InteropServices.ProgId("belteBex.MdeBelege")>
Public Class MdeBelege
	Inherits Sagede.OfficeLine.Interop90.VBCollectionBase(Of MdeBeleg, belnetor.OfficeLine.Wawi.MDE.MdeBeleg)
	Implements belteBex.MdeBelege


       ''' <summary>
       ''' DirectCast throws InvalidCastException unless the argument is this assembly's MdeBeleg
       ''' class; the list stores the underlying document, not the wrapper.
       ''' </summary>
       Sub Add(mdeBeleg As belteBex.MdeBeleg) Implements belteBex.MdeBelege.Add
           _realObject.Add(DirectCast(mdeBeleg, MdeBeleg).GetRealObject)
       End Sub

       ''' <summary>
       ''' The index goes unchanged to the underlying list's RemoveAt, so it follows that list's own
       ''' indexing.
       ''' </summary>
       Sub Remove(index As Integer) Implements belteBex.MdeBelege.Remove
           _realObject.RemoveAt(index)
       End Sub

       ''' <summary>
       ''' Reads through GetRealList rather than the field, so a Nothing field becomes a new empty
       ''' list and the result is 0 instead of a NullReferenceException.
       ''' </summary>
       Function Count() As Integer Implements belteBex.MdeBelege.Count
           Return GetRealList.Count
       End Function

       ReadOnly Property Item(Index As Integer) As belteBex.MdeBeleg Implements belteBex.MdeBelege.Item
           Get
               ' A fresh wrapper is built on every call, so two reads of the same index return
               ' distinct COM objects over one underlying document.
               Return New MdeBeleg(_realObject.Item(Index))
           End Get
       End Property

       Public Function GetEnumerator1() As System.Collections.IEnumerator Implements belteBex.MdeBelege.GetEnumerator
           ' The base enumerator wraps each underlying document in MdeBeleg, as Item does.
           Return MyBase.GetEnumerator()
       End Function

       ''' <summary>
       ''' Explicit IEnumerable implementation, so a .NET For Each over this class takes the same
       ''' wrapped enumerator that COM clients get.
       ''' </summary>
       Private Function System_Collections_IEnumerable_GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
           Return GetEnumerator1()
       End Function

       ''' <summary>
       ''' Hides the base GetEnumerator with the same signature, so direct calls on MdeBelege also
       ''' go through GetEnumerator1.
       ''' </summary>
       Public Overloads Function GetEnumerator() As System.Collections.IEnumerator
           Return GetEnumerator1()
       End Function

       ''' <summary>
       ''' Raw enumerator over the underlying documents, which MyBase.GetEnumerator builds on.
       ''' </summary>
       Protected Overrides ReadOnly Property GetRealEnumerator As IEnumerator
           Get
               Return _realObject.GetEnumerator
           End Get
       End Property

       Protected Overrides ReadOnly Property GetRealItem(index As String) As belnetor.OfficeLine.Wawi.MDE.MdeBeleg
           Get
               COMInteropHelper.HandleString(index)
               Return Nothing
           End Get
       End Property

       ''' <summary>
       ''' Creates an empty underlying list when the field is Nothing and stores it in the field, so
       ''' later reads see that same list.
       ''' </summary>
       Protected Overrides ReadOnly Property GetRealList As System.Collections.Generic.IList(Of belnetor.OfficeLine.Wawi.MDE.MdeBeleg)
           Get
               If _realObject Is Nothing Then _realObject = New belnetor.OfficeLine.Wawi.MDE.MdeBelege
               Return _realObject
           End Get
       End Property


       ''' <summary>
       ''' COM creation through the ProgId needs this public parameterless constructor; it starts
       ''' with an empty underlying list.
       ''' </summary>
       Public Sub New()
           MyBase.New()
           _realObject = New belnetor.OfficeLine.Wawi.MDE.MdeBelege
       End Sub

       ''' <summary>
       ''' Keeps the given list by reference, so adds and removes made through this wrapper change
       ''' that same list.
       ''' </summary>
       Public Sub New(realObject As belnetor.OfficeLine.Wawi.MDE.MdeBelege)
           MyBase.New()
           _realObject = realObject
       End Sub

	''' <summary>
	''' Unwrap point for .NET code; it returns the same reference held in the field.
	''' </summary>
	Public Function GetRealObject() As belnetor.OfficeLine.Wawi.MDE.MdeBelege
		Return _realObject
	End Function

       Private _realObject As belnetor.OfficeLine.Wawi.MDE.MdeBelege


End Class

   ''' <summary>
   ''' ComSourceInterfaces publishes __MdeBelegHelper as the event source, so COM clients can sink
   ''' the meter events; _MdeBelegHelper is the default interface they call.
   ''' </summary>
   <System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)>
   <System.Runtime.InteropServices.ComDefaultInterface(GetType(belteBex._MdeBelegHelper))>
   <System.Runtime.InteropServices.ComSourceInterfaces(GetType(belteBex.__MdeBelegHelper))>
   <System.Runtime.InteropServices.Guid("E0DE8E26-E44E-41EE-B8ED-E3FED0AAD011")>
   <System.Runtime.InteropServices.ProgId("belteBex.MdeBelegHelper")>
   Public Class MdeBelegHelper
       Implements belteBex.MdeBelegHelper


       ''' <summary>
       ''' WithEvents attaches the Handles clauses below to whatever helper is assigned here,
       ''' including one passed to the second constructor; assigning a new object moves the handlers
       ''' to it.
       ''' </summary>
       Private WithEvents _realObject As belnetor.OfficeLine.Wawi.MDE.MdeBelegHelper

       ''' <summary>
       ''' Flattens the engine's event arguments into the message text and maximum step count;
       ''' sender is dropped.
       ''' </summary>
       Private Sub _realObject_MeterInit(sender As Object, e As Sagede.OfficeLine.Engine.TaskMeterInitEventArgs) Handles _realObject.MeterInit
           RaiseEvent MeterInit(e.Message, e.MaxSteps)
       End Sub

       Public Event MeterInit(sText As String, lCount As Integer)

       Private Event MeterInit1 As belteBex.__MdeBelegHelper_MeterInitEventHandler Implements belteBex.__MdeBelegHelper_Event.MeterInit

       ''' <summary>
       ''' The update arguments are discarded, so listeners get only a bare notification.
       ''' </summary>
       Private Sub _realObject_MeterUpdate(sender As Object, e As Sagede.OfficeLine.Engine.TaskMeterUpdateEventArgs) Handles _realObject.MeterUpdate
           RaiseEvent MeterUpdate()
       End Sub

       Public Event MeterUpdate()

       Private Event MeterUpdate1 As belteBex.__MdeBelegHelper_MeterUpdateEventHandler Implements belteBex.__MdeBelegHelper_Event.MeterUpdate

       Private Sub _realObject_MeterRemove(sender As Object, e As EventArgs) Handles _realObject.MeterRemove
           RaiseEvent MeterRemove()
       End Sub

       Public Event MeterRemove()

       Private Event MeterRemove1 As belteBex.__MdeBelegHelper_MeterRemoveEventHandler Implements belteBex.__MdeBelegHelper_Event.MeterRemove


       Public Sub New()
           _realObject = New belnetor.OfficeLine.Wawi.MDE.MdeBelegHelper
       End Sub

       Public Sub New(realObject As belnetor.OfficeLine.Wawi.MDE.MdeBelegHelper)
           me._realObject = realObject
       End Sub

       Public Function GetRealObject() As belnetor.OfficeLine.Wawi.MDE.MdeBelegHelper
           Return _realObject
       End Function

       ''' <summary>
       ''' Both objects are unwrapped with DirectCast, so each must be the concrete interop class or
       ''' an InvalidCastException is thrown; bSilentMode passes through as given.
       ''' </summary>
       Public Sub Initialize(mandant As OLSysIInterop90.Mandant, mdeBeleg As belteBex.MdeBeleg, bSilentMode As Boolean) Implements belteBex.MdeBelegHelper.Initialize
           _realObject.Initialize(DirectCast(mandant, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, DirectCast(mdeBeleg, MdeBeleg).GetRealObject, bSilentMode)
       End Sub

       Public ReadOnly Property oRealMdeBeleg As belteBex.MdeBeleg Implements belteBex.MdeBelegHelper.oRealMdeBeleg
           Get
               ' Returns Nothing instead of wrapping Nothing, so COM callers can test the result
               ' with Is Nothing.
               If _realObject.RealMdeBeleg Is Nothing Then Return Nothing
               Return New MdeBeleg(_realObject.RealMdeBeleg)
           End Get
       End Property

       Public ReadOnly Property oVorbereiteterMdeBeleg As belteBex.MdeBeleg Implements belteBex.MdeBelegHelper.oVorbereiteterMdeBeleg
           Get
               If _realObject.VorbereiteterMdeBeleg Is Nothing Then Return Nothing
               Return New MdeBeleg(_realObject.VorbereiteterMdeBeleg)
           End Get
       End Property

       ReadOnly Property oKomBelege As Object Implements belteBex.MdeBelegHelper.oKomBelege
           Get
               Throw New NotImplementedException("Obsolete")
           End Get
       End Property

       ReadOnly Property oErrors As OLSysIInterop90.ErrorCollection Implements belteBex.MdeBelegHelper.oErrors
           Get
               ' Each read builds a new ErrorCollection over the underlying errors, with the same
               ' Nothing check as the document properties.
               If _realObject.Errors Is Nothing Then Return Nothing
               Return New Sagede.OfficeLine.Interop90.ErrorCollection(_realObject.Errors)
           End Get
       End Property

       ReadOnly Property oPaletten As Object Implements belteBex.MdeBelegHelper.oPaletten
           Get
               Throw New NotImplementedException("Obsolete")
           End Get
       End Property

       ReadOnly Property oQuellPaletten As Object Implements belteBex.MdeBelegHelper.oQuellPaletten
           Get
               ' ObjectFactory.Create receives a type name string and the underlying collection as
               ' its only argument, and the result goes back as Object.
               If _realObject.QuellPaletten Is Nothing Then Return Nothing
               Return belnetor.OfficeLine.Integration.ObjectFactory.Create( _
                   "belnetor.OfficeLine.Wawi.RENROZO.Paletten.Interop, belnetor.OfficeLine.Wawi.RENROZO.Paletten.Interop.abaPaletten", _
                   New Object() {_realObject.QuellPaletten})
           End Get
       End Property

       ReadOnly Property oZielPaletten As Object Implements belteBex.MdeBelegHelper.oZielPaletten
           Get
               If _realObject.ZielPaletten Is Nothing Then Return Nothing
               Return belnetor.OfficeLine.Integration.ObjectFactory.Create( _
                   "belnetor.OfficeLine.Wawi.RENROZO.Paletten.Interop, belnetor.OfficeLine.Wawi.RENROZO.Paletten.Interop.abaPaletten", _
                   New Object() {_realObject.ZielPaletten})
           End Get
       End Property

       ReadOnly Property oPrintPaletten As Object Implements belteBex.MdeBelegHelper.oPrintPaletten
           Get
               ' Print palettes use a different wrapper type name from the source and target
               ' palettes, but are built the same way.
               If _realObject.PrintPaletten Is Nothing Then Return Nothing
               Return belnetor.OfficeLine.Integration.ObjectFactory.Create( _
                   "belnetor.OfficeLine.Wawi.RENROZO.Paletten.Interop, belnetor.OfficeLine.Wawi.RENROZO.Paletten.Interop.abaPaletteDruckCol", _
                   New Object() {_realObject.PrintPaletten})
           End Get
       End Property

       Public Sub gPrepareMdeBeleg() Implements belteBex.MdeBelegHelper.gPrepareMdeBeleg
           If Not _realObject.PrepareMdeBeleg Then
               Dim bDummy As Boolean = False
           End If
       End Sub

       Public Function oGetMdePositionenByReferenz(mdeBeleg As belteBex.MdeBeleg, _
               referenzTyp As String, _
               referenzBelId As Integer) As belteBex.MdePositionen Implements belteBex.MdeBelegHelper.oGetMdePositionenByReferenz
           COMInteropHelper.HandleString(referenzTyp)
           ' The document is unwrapped by DirectCast, as in Initialize, and the positions found
           ' come back in a new MdePositionen wrapper.
           Return New MdePositionen(_realObject.GetMdePositionenByReferenz(DirectCast(mdeBeleg, MdeBeleg).GetRealObject, referenzTyp, referenzBelId))
       End Function

       ''' <summary>
       ''' Both accessors go straight to the underlying helper's SilentMode, so this class keeps no
       ''' separate copy of the flag.
       ''' </summary>
       Public Property bSilentMode As Boolean Implements belteBex.MdeBelegHelper.bSilentMode
           Get
               Return _realObject.SilentMode
           End Get
           Set(value As Boolean)
               _realObject.SilentMode = value
           End Set
       End Property
   End Class
