' Wraps a PreisherkunftItemAccess so COM clients can read and change one line of a price-origin
' breakdown. Every member forwards to the single _realObject field. That field must first be set
' by the one-argument constructor or by Create, because members called before then fail with a
' NullReferenceException. Integer position types from COM are narrowed to Short and cast to
' PreisherkunftPosTypes before they are forwarded. Related objects such as the Beleg, the
' position, the Kondition and a previous item are wrapped in a new interop object on every read,
' so two reads give two separate wrapper instances around the same underlying object.
Imports belnetor.Sage100.Wawi.Konditionen.Preisherkunft
Imports System.Runtime.InteropServices
Imports OLAbfIBeleg90
Imports Sagede.Core.Tools
Imports fenvaTor

''' <summary>
''' ComDefaultInterface makes _PreisherkunftItem the interface that COM clients see by default.
''' ClassInterfaceType.None stops an automatic class interface from being generated.
''' </summary>
<Guid("b0a7d8ff-349b-4bba-b433-53f2f4e05f5a"), _
    ProgId("fenvaTor.PreisherkunftItem"), _
    ComDefaultInterface(GetType(fenvaTor._PreisherkunftItem)), _
    ClassInterface(ClassInterfaceType.None)>
Public Class PreisherkunftItem

    Implements fenvaTor.PreisherkunftItem

    ''' <summary>
    ''' The wrapped item. Only the one-argument constructor and Create assign it.
    ''' </summary>
    Private _realObject As PreisherkunftItemAccess
    ''' <summary>
    ''' Lets .NET code that holds this wrapper reach the wrapped item, in the same way this class
    ''' unwraps Mandant, position and collection wrappers in Create.
    ''' </summary>
    Public Function GetRealObject() As belnetor.Sage100.Wawi.Konditionen.Preisherkunft.PreisherkunftItemAccess
        Return _realObject
    End Function

    ''' <summary>
    ''' This constructor is used when COM creates the object by ProgId. _realObject stays Nothing
    ''' until Create is called.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal realObject As PreisherkunftItemAccess)
        _realObject = realObject
    End Sub

    Public ReadOnly Property cAbzug() As Decimal Implements _PreisherkunftItem.cAbzug
        Get
            Return _realObject.Abzug
        End Get
    End Property

    Public Property cBetrag() As Decimal Implements _PreisherkunftItem.cBetrag
        Get
            Return _realObject.Betrag
        End Get
        Set(ByVal Value As Decimal)
            _realObject.Betrag = Value
        End Set
    End Property

    Public Property cBetragManuell() As Decimal Implements _PreisherkunftItem.cBetragManuell
        Get
            Return _realObject.BetragManuell
        End Get
        Set(ByVal Value As Decimal)
            _realObject.BetragManuell = Value
        End Set
    End Property

    Public Property cGesamt() As Decimal Implements _PreisherkunftItem.cGesamt
        Get
            Return _realObject.Gesamt
        End Get
        Set(ByVal Value As Decimal)
            _realObject.Gesamt = Value
        End Set
    End Property

    Public Property cProzentsatz() As Decimal Implements _PreisherkunftItem.cProzentsatz
        Get
            Return _realObject.Prozentsatz
        End Get
        Set(ByVal Value As Decimal)
            _realObject.Prozentsatz = Value
        End Set
    End Property

    Public Property cProzentsatzManuell() As Decimal Implements _PreisherkunftItem.cProzentsatzManuell
        Get
            Return _realObject.ProzentsatzManuell
        End Get
        Set(ByVal Value As Decimal)
            _realObject.ProzentsatzManuell = Value
        End Set
    End Property

    Public Sub Create(ByVal oMan As OLSysIInterop90.Mandant, ByVal oPos As OLAbfIBeleg90.AbfBelegPosition, _
                      ByVal oItemCollection As PreisherkunftCol) Implements _PreisherkunftItem.Create
        ' Create replaces any item already held. Each argument must be the concrete wrapper type,
        ' or its DirectCast throws an InvalidCastException before anything is assigned.
        _realObject = New PreisherkunftItemAccess(DirectCast(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, _
                                   DirectCast(oPos, Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBelegPosition).GetRealObject, _
                                   DirectCast(oItemCollection, PreisherkunftCollection).GetRealObject())
    End Sub

    Public Sub InitBelegRabatt(ByVal lPosType As Integer, ByVal nBelegRabattIndex As Short) _
        Implements _PreisherkunftItem.InitBelegRabatt
        ' CShort throws an OverflowException for values outside the Short range, such as 40000. An
        ' in-range value such as 3 becomes enum value 3 whether or not PreisherkunftPosTypes
        ' defines that member.
        Me._realObject.InitBelegRabatt(CType(CShort(lPosType), PreisherkunftPosTypes), nBelegRabattIndex)
    End Sub

    Public Sub InitBelegStaffelrabatt(ByVal lPosType As Integer, ByVal oBelegStaffelrabatt As OLAbfIBeleg90.AbfBelegStaffelrabatt) _
        Implements _PreisherkunftItem.InitBelegStaffelrabatt
        Me._realObject.InitBelegStaffelrabatt(CType(CShort(lPosType), PreisherkunftPosTypes), DirectCast(oBelegStaffelrabatt, Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBelegStaffelrabatt).GetRealObject)
    End Sub

    Public Sub InitGuppenKopf(ByVal lPosType As Integer, ByVal sBezeichnung As String) _
                            Implements _PreisherkunftItem.InitGuppenKopf
        COMInteropHelper.HandleString(sBezeichnung)
        ' The interface member is spelled InitGuppenKopf, but the call goes to the wrapped item's
        ' InitGruppenKopf.
        Me._realObject.InitGruppenKopf(CType(CShort(lPosType), PreisherkunftPosTypes), sBezeichnung)
    End Sub

    Public Sub InitPosEinkaufspreis(ByVal lPosType As Integer) _
                            Implements _PreisherkunftItem.InitPosEinkaufspreis
        Me._realObject.InitPosEinkaufsPreis(CType(CShort(lPosType), PreisherkunftPosTypes))
    End Sub

    Public Sub InitPosKondition(ByVal lPosType As Integer, ByVal oKondition As fenvaTor.clsKondition) _
        Implements _PreisherkunftItem.InitPosKondition
        Me._realObject.InitPosKondition(CType(CShort(lPosType), PreisherkunftPosTypes), DirectCast(oKondition, Kondition).GetRealObject())
    End Sub

    Public Sub InitPosPreis(ByVal lPosType As Integer) _
        Implements _PreisherkunftItem.InitPosPreis
        Me._realObject.InitPosPreis(CType(CShort(lPosType), PreisherkunftPosTypes))
    End Sub

    Public Sub InitPosBedarfsdeckerEinkauf(ByVal lPosType As Integer) _
    Implements _PreisherkunftItem.InitPosBedarfsdeckerEinkauf
        Me._realObject.InitPosBedarfdeckerEinkauf(CType(CShort(lPosType), PreisherkunftPosTypes))
    End Sub

    Public Sub InitPosRabatt(ByVal lPosType As Integer) _
                            Implements _PreisherkunftItem.InitPosRabatt
        Me._realObject.InitPosRabatt(CType(CShort(lPosType), PreisherkunftPosTypes))
    End Sub

    Public Sub InitPosRohertrag(ByVal lPosType As Integer) _
        Implements _PreisherkunftItem.InitPosRohertrag
        Me._realObject.InitPosRohertrag(CType(CShort(lPosType), PreisherkunftPosTypes))
    End Sub

    Public Sub InitPosErgebnis(ByVal lPosType As Integer) _
                            Implements _PreisherkunftItem.InitPosErgebnis
        Me._realObject.InitPosErgebnis(CType(CShort(lPosType), PreisherkunftPosTypes))
    End Sub

    Public Sub InitBelegErgebnis(ByVal lPosType As Integer) _
                            Implements _PreisherkunftItem.InitBelegErgebnis
        ' InitBelegErgebnis and InitBelegErgebnis2 call the same method and differ only in this
        ' Boolean: False here, True in InitBelegErgebnis2.
        Me._realObject.InitBelegErgebnis(CType(CShort(lPosType), PreisherkunftPosTypes), False)
    End Sub

    Public Sub InitBelegErgebnis2(ByVal lPosType As Integer) _
                            Implements _PreisherkunftItem.InitBelegErgebnis2
        Me._realObject.InitBelegErgebnis(CType(CShort(lPosType), PreisherkunftPosTypes), True)
    End Sub

    Public Function lGetItemIndex() As Integer _
                            Implements _PreisherkunftItem.lGetItemIndex
        Return Me._realObject.GetItemIndex()
    End Function

    Public ReadOnly Property lPreisherkunft() As fenvaTor.PREISHERKUNFT Implements _PreisherkunftItem.lPreisherkunft
        Get
            Return _realObject.Preisherkunft
        End Get
    End Property

    Public Property nEbene() As Short Implements _PreisherkunftItem.nEbene
        Get
            Return Me._realObject.Ebene
        End Get
        Set(ByVal nValue As Short)
            Me._realObject.Ebene = nValue
        End Set
    End Property

    Public Function nLookupPrevEbene(ByVal bBeleg As Boolean) As Short Implements _PreisherkunftItem.nLookupPrevEbene
        ' Only the position-level lookup is supported, so passing True throws before the wrapped
        ' item is consulted.
        If (bBeleg) Then
            Throw New NotImplementedException("Parameter 'bBeleg' nicht unterstützt.")
        End If

        Return Me._realObject.LookupPrevEbene()
    End Function

    Public ReadOnly Property oBeleg() As OLAbfIBeleg90.AbfBeleg Implements _PreisherkunftItem.oBeleg
        Get
            ' The Beleg is reached through the position's Parent, so an item without a position
            ' also reports no Beleg.
            If (_realObject.BelegPosition Is Nothing) Then
                Return Nothing
            Else
                Return New Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBeleg(_realObject.BelegPosition.Parent)
            End If
        End Get
    End Property

    Public ReadOnly Property oBelegPosition() As OLAbfIBeleg90.AbfBelegPosition Implements _PreisherkunftItem.oBelegPosition
        Get
            If (_realObject.BelegPosition Is Nothing) Then
                Return Nothing
            Else
                Return New Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBelegPosition(_realObject.BelegPosition)
            End If
        End Get
    End Property

    Public ReadOnly Property oBelegStaffelrabatt() As OLAbfIBeleg90.AbfBelegStaffelrabatt Implements _PreisherkunftItem.oBelegStaffelrabatt
        Get
            If (_realObject.BelegStaffelrabatt Is Nothing) Then
                Return Nothing
            Else
                Return New Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBelegStaffelrabatt(_realObject.BelegStaffelrabatt)
            End If
        End Get
    End Property

    Public Function oGetPreviousItem() As fenvaTor.PreisherkunftItem Implements _PreisherkunftItem.oGetPreviousItem
        Dim item As PreisherkunftItemAccess = _
            _realObject.GetPreviousItem()
        If (item Is Nothing) Then
            Return Nothing
        Else
            ' A previous item is wrapped in a new PreisherkunftItem, and Nothing is returned
            ' unchanged when there is none.
            Return New PreisherkunftItem(item)
        End If
    End Function

    Public Function oGetPreviousItemByType(ByVal lPreisherkunft As fenvaTor.PREISHERKUNFT) As fenvaTor.PreisherkunftItem Implements _PreisherkunftItem.oGetPreviousItemByType
        Throw New NotImplementedException()
    End Function

    Public ReadOnly Property oKondition() As fenvaTor.clsKondition Implements _PreisherkunftItem.oKondition
        Get
            If (_realObject.Kondition Is Nothing) Then
                Return Nothing
            Else
                ' The wrapped Kondition must be a KonditionAbfItem, or this DirectCast throws an
                ' InvalidCastException.
                Return New Kondition(DirectCast(_realObject.Kondition, belnetor.Sage100.Wawi.Konditionen.Entities.KonditionAbfItem))
            End If
        End Get
    End Property

    Public ReadOnly Property oKonditionen() As fenvaTor.clsKonditionen Implements _PreisherkunftItem.oKonditionen
        Get
            If (_realObject.Konditionen Is Nothing) Then
                Return Nothing
            Else
                Return New Konditionen(_realObject.Konditionen)
            End If
        End Get
    End Property

    Public Property PosType() As Integer Implements _PreisherkunftItem.PosType
        Get
            ' The enum value widens to Integer on the way out. The setter narrows it back through
            ' CShort, so writing values outside the Short range throws an OverflowException.
            Return _realObject.GridPosType
        End Get
        Set(ByVal Value As Integer)
            _realObject.GridPosType = CType(CShort(Value), PreisherkunftPosTypes)
        End Set
    End Property

    Public Sub RecalcAbzug() _
                            Implements _PreisherkunftItem.RecalcAbzug
        Me._realObject.RecalcAbzug()
    End Sub

    Public Sub RecalcGesamtWert(ByVal lStartIndex As Integer) _
                            Implements _PreisherkunftItem.RecalcGesamtWert
        ' lStartIndex is passed on unchanged and is not range-checked here.
        Me._realObject.RecalcGesamtWert(lStartIndex)
    End Sub

    Public Sub SaveChanges() Implements _PreisherkunftItem.SaveChanges
        Me._realObject.ChangesToBeleg()
    End Sub

    Public Property sBezeichnung() As String Implements _PreisherkunftItem.sBezeichnung
        Get
            Return _realObject.Bezeichnung
        End Get
        Set(ByVal Value As String)
            ' The incoming COM string goes through COMInteropHelper.HandleString before it is
            ' stored, as in InitGuppenKopf and sME.
            COMInteropHelper.HandleString(Value)
            _realObject.Bezeichnung = Value
        End Set
    End Property

    Public ReadOnly Property sCollectionKey() As String Implements _PreisherkunftItem.sCollectionKey
        Get
            Return _realObject.CollectionKey
        End Get
    End Property

    Public Property sME() As String Implements _PreisherkunftItem.sME
        Get
            Return _realObject.Mengeneinheit
        End Get
        Set(ByVal Value As String)
            COMInteropHelper.HandleString(Value)
            _realObject.Mengeneinheit = Value
        End Set
    End Property

End Class
