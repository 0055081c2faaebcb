Imports System.Runtime.InteropServices
Imports Sagede.OfficeLine.Interop90

''' <summary>
''' COM wrapper of one release booking of a cost accrual; all state lives in the wrapped entity.
''' </summary>
<Guid("44484c53-9a1a-4cab-8574-92b573f39bc8")>
<ProgId("zalreTec.abaZkRueckstBuItem")>
<ComDefaultInterface(GetType(zalreTec._abaZkRueckstBuItem))>
<ClassInterface(ClassInterfaceType.None)>
Public Class ZusatzkostenRueckstellungsBuchungenItem
    Implements zalreTec.abaZkRueckstBuItem

    ''' <summary>
    ''' Backing entity of one booking; the properties forward to it without checks, so any
    ''' validation of amount or date has to happen in the entity or its callers.
    ''' </summary>
    Private _realObject As Entities.ZusatzkostenRueckstellungsBuchungenItem

    ''' <summary>
    ''' Parameterless constructor for COM creation by ProgId, starting from a new entity.
    ''' </summary>
    Public Sub New()
        Me._realObject = New Entities.ZusatzkostenRueckstellungsBuchungenItem()
    End Sub

    Public Sub New(ByVal realObject As Entities.ZusatzkostenRueckstellungsBuchungenItem)
        Me._realObject = realObject
    End Sub

    Public Function GetRealObject() As Entities.ZusatzkostenRueckstellungsBuchungenItem
        Return Me._realObject
    End Function

    Public ReadOnly Property lID As Integer Implements zalreTec.abaZkRueckstBuItem.lID
        Get
            Return Me._realObject.Id
        End Get
    End Property

    ''' <summary>
    ''' Neither id has a setter, so the link from a booking to its accrual is fixed by whoever
    ''' builds the entity, not by COM callers.
    ''' </summary>
    Public ReadOnly Property lRueckstellungID As Integer Implements zalreTec.abaZkRueckstBuItem.lRueckstellungID
        Get
            Return Me._realObject.RueckstellungId
        End Get
    End Property

    Public Property cBetragEw As Decimal Implements zalreTec.abaZkRueckstBuItem.cBetragEw
        Get
            Return Me._realObject.BetragEw
        End Get
        Set(value As Decimal)
            Me._realObject.BetragEw = value
        End Set
    End Property

    Public Property dtBuchungsdatum As Date Implements zalreTec.abaZkRueckstBuItem.dtBuchungsdatum
        Get
            Return Me._realObject.Buchungsdatum
        End Get
        Set(value As Date)
            Me._realObject.Buchungsdatum = value
        End Set
    End Property

    Public Property bAusbuchen As Boolean Implements zalreTec.abaZkRueckstBuItem.bAusbuchen
        Get
            Return Me._realObject.Ausbuchen
        End Get
        Set(value As Boolean)
            Me._realObject.Ausbuchen = value
        End Set
    End Property

End Class

''' <summary>
''' COM wrapper of the release bookings a BuchungsManager holds.
''' </summary>
<Guid("2a4f1dcc-7158-4260-8cb5-7d79688b2158")>
<ProgId("zalreTec.abaZkRueckstBuCol")>
<ComDefaultInterface(GetType(zalreTec._abaZkRueckstBuCol))>
<ClassInterface(ClassInterfaceType.None)>
Public Class ZusatzkostenRueckstellungsBuchungenCollection
    Inherits VBCollectionBase(Of ZusatzkostenRueckstellungsBuchungenItem, Entities.ZusatzkostenRueckstellungsBuchungenItem)
    Implements zalreTec.abaZkRueckstBuCol

    ''' <summary>
    ''' The three GetReal* overrides below hand this same object to VBCollectionBase, so
    ''' enumeration, keyed lookup and list access in the base all see one underlying collection.
    ''' </summary>
    Private _realObject As Entities.ZusatzkostenRueckstellungsBuchungenCollection

    ''' <summary>
    ''' There is no parameterless constructor, so COM cannot create this collection by ProgId;
    ''' instances come from .NET code that already holds the entity collection.
    ''' </summary>
    Public Sub New(ByVal realObject As Entities.ZusatzkostenRueckstellungsBuchungenCollection)
        Me._realObject = realObject
    End Sub

    Public Function GetRealObject() As Entities.ZusatzkostenRueckstellungsBuchungenCollection
        Return Me._realObject
    End Function

    ''' <summary>
    ''' Count is read from the entity collection, not from the base class.
    ''' </summary>
    Public ReadOnly Property Count As Integer Implements zalreTec.abaZkRueckstBuCol.Count
        Get
            Return Me._realObject.Count
        End Get
    End Property

    ''' <summary>
    ''' Published to COM as Item; the index goes unchanged to MyBase.Item, so whether it starts at 0
    ''' or 1 is the base class's rule.
    ''' </summary>
    Public ReadOnly Property ItemByIndex(lIndex As Integer) As zalreTec.abaZkRueckstBuItem Implements zalreTec.abaZkRueckstBuCol.Item
        Get
            Return MyBase.Item(lIndex)
        End Get
    End Property

    ''' <summary>
    ''' Private explicit implementation of IEnumerable.GetEnumerator, which the COM interface
    ''' inherits; it delegates to the base class, so For Each over the COM object uses the base
    ''' enumerator.
    ''' </summary>
    Private Function GetEnumerator2() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return MyBase.GetEnumerator()
    End Function

    Protected Overrides ReadOnly Property GetRealEnumerator As System.Collections.IEnumerator
        Get
            Return Me._realObject.GetEnumerator()
        End Get
    End Property

    ''' <summary>
    ''' Key lookup uses the entity collection's default String indexer; a missing key behaves as
    ''' that indexer does.
    ''' </summary>
    Protected Overrides ReadOnly Property GetRealItem(key As String) As Entities.ZusatzkostenRueckstellungsBuchungenItem
        Get
            Return Me._realObject(key)
        End Get
    End Property

    ''' <summary>
    ''' Returns the entity collection itself as the list the base class works on.
    ''' </summary>
    Protected Overrides ReadOnly Property GetRealList As IList(Of Entities.ZusatzkostenRueckstellungsBuchungenItem)
        Get
            Return Me._realObject
        End Get
    End Property

End Class
