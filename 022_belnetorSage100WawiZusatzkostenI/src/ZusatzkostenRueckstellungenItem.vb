Imports System.Runtime.InteropServices
Imports Sagede.Core.Tools

''' <summary>
''' COM wrapper of one cost accrual (open item of a creditor); all state lives in the wrapped entity.
''' </summary>
<Guid("9e6d0c73-2dbc-4498-a60c-680f95496e52")>
<ProgId("zalreTec.abaZkRueckstItem")>
<ComDefaultInterface(GetType(zalreTec._abaZkRueckstItem))>
<ClassInterface(ClassInterfaceType.None)>
Public Class ZusatzkostenRueckstellungenItem
    Implements zalreTec.abaZkRueckstItem

    ''' <summary>
    ''' Backing entity: no property keeps its own copy, so a value set through COM is at once
    ''' visible in the object GetRealObject returns, and vice versa.
    ''' </summary>
    Private _realObject As Entities.ZusatzkostenRueckstellungenItem

    ''' <summary>
    ''' Public parameterless constructor, which COM needs to create the class by its ProgId; it
    ''' starts from a new entity.
    ''' </summary>
    Public Sub New()
        Me._realObject = New Entities.ZusatzkostenRueckstellungenItem()
    End Sub

    ''' <summary>
    ''' Wraps an entity supplied by .NET code instead of creating one.
    ''' </summary>
    Public Sub New(ByVal realObject As Entities.ZusatzkostenRueckstellungenItem)
        Me._realObject = realObject
    End Sub

    Public Function GetRealObject() As Entities.ZusatzkostenRueckstellungenItem
        Return Me._realObject
    End Function

    ''' <summary>
    ''' Id and BelId have no setters here, so COM clients cannot re-key an accrual or attach it to
    ''' another document through this wrapper.
    ''' </summary>
    Public ReadOnly Property lID As Integer Implements zalreTec.abaZkRueckstItem.lID
        Get
            Return Me._realObject.Id
        End Get
    End Property

    Public ReadOnly Property lBelID As Integer Implements zalreTec.abaZkRueckstItem.lBelID
        Get
            Return Me._realObject.BelId
        End Get
    End Property

    Public Property sKreditor As String Implements zalreTec.abaZkRueckstItem.sKreditor
        Get
            Return Me._realObject.Kreditor
        End Get
        Set(value As String)
            ' Both string setters pass the incoming COM value through
            ' COMInteropHelper.HandleString before storing it in the entity.
            COMInteropHelper.HandleString(value)
            Me._realObject.Kreditor = value
        End Set
    End Property

    Public Property sKostenart As String Implements zalreTec.abaZkRueckstItem.sKostenart
        Get
            Return Me._realObject.Kostenart
        End Get
        Set(value As String)
            COMInteropHelper.HandleString(value)
            Me._realObject.Kostenart = value
        End Set
    End Property

    Public Property cBetrag As Decimal Implements zalreTec.abaZkRueckstItem.cBetrag
        Get
            Return Me._realObject.Betrag
        End Get
        Set(value As Decimal)
            Me._realObject.Betrag = value
        End Set
    End Property

    ''' <summary>
    ''' The open amount is read-only here, so whatever keeps it in step with cBetrag lives in the
    ''' entity, not in this wrapper.
    ''' </summary>
    Public ReadOnly Property cBetragOffen As Decimal Implements zalreTec.abaZkRueckstItem.cBetragOffen
        Get
            Return Me._realObject.BetragOffen
        End Get
    End Property

    ''' <summary>
    ''' Betrag, Ausgebucht and Datum go to the entity without checks; a negative amount or any date
    ''' is passed on as given.
    ''' </summary>
    Public Property bAusgebucht As Boolean Implements zalreTec.abaZkRueckstItem.bAusgebucht
        Get
            Return Me._realObject.Ausgebucht
        End Get
        Set(value As Boolean)
            Me._realObject.Ausgebucht = value
        End Set
    End Property

    Public Property dtDatum As Date Implements zalreTec.abaZkRueckstItem.dtDatum
        Get
            Return Me._realObject.Datum
        End Get
        Set(value As Date)
            Me._realObject.Datum = value
        End Set
    End Property

End Class
