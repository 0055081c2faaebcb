' Wraps a ZusatzkostenReferenz entity for COM. Each property reads or writes the matching entity
' member, and the string setters pass the value through HandleString first. The key, comparison,
' copy and clone members forward to the entity's instance or shared methods. Every member that
' takes another reference casts it back to this class to reach its entity, so arguments must be
' instances of this class or the cast fails.
Imports System.Runtime.InteropServices
Imports OLSysIInterop90
Imports belnetor.Sage100.Wawi.Zusatzkosten.Entities
Imports OLAbfIBeleg90

<ProgId("zalreTec.abaZkReferenz")>
<ComDefaultInterface(GetType(zalreTec._abaZkReferenz))>
<Guid("482e9f92-6a6c-4a60-bbe7-5075781274dd")>
<ClassInterface(ClassInterfaceType.None)>
Public Class ZusatzkostenReferenz
    Implements zalreTec.abaZkReferenz

    ''' <summary>
    ''' The default constructor creates a fresh entity, so a COM-created reference always has an
    ''' entity to write into. The other constructor stores the entity it receives.
    ''' </summary>
    Private _realObject As belnetor.Sage100.Wawi.Zusatzkosten.Entities.ZusatzkostenReferenz

#Region "Constructors"

    Public Sub New()
        MyBase.New()
        _realObject = New Entities.ZusatzkostenReferenz
    End Sub

    Public Sub New(ByVal realObject As Entities.ZusatzkostenReferenz)
        _realObject = realObject
    End Sub

#End Region

    Public Function GetRealObject() As Entities.ZusatzkostenReferenz

        Return _realObject

    End Function

    Public ReadOnly Property CollectionKey As String Implements zalreTec.abaZkReferenz.CollectionKey
        Get
            Return _realObject.CollectionKey
        End Get
    End Property

    Public Property nMandantId As Short Implements zalreTec.abaZkReferenz.nMandantId
        Get
            Return _realObject.Mandant
        End Get
        Set(value As Short)
            _realObject.Mandant = value
        End Set
    End Property

    Public Property sReferenzTyp As String Implements zalreTec.abaZkReferenz.sReferenzTyp
        Get
            Return _realObject.ReferenzTyp
        End Get
        Set(value As String)
            ' Strings from COM go through HandleString before they are stored. The getters return
            ' the entity's value as it is.
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)
            _realObject.ReferenzTyp = value
        End Set
    End Property

    Public Property lReferenzBelPosId As Int32 Implements zalreTec.abaZkReferenz.lReferenzBelPosId
        Get
            Return _realObject.ReferenzBelPosId
        End Get
        Set(value As Int32)
            _realObject.ReferenzBelPosId = value
        End Set
    End Property

    Public Property lReferenzBelId As Int32 Implements zalreTec.abaZkReferenz.lReferenzBelId
        Get
            Return _realObject.ReferenzBelId
        End Get
        Set(value As Int32)
            _realObject.ReferenzBelId = value
        End Set
    End Property

    Public Property sReferenzBelegnummer As String Implements zalreTec.abaZkReferenz.sReferenzBelegnummer
        Get
            Return _realObject.ReferenzBelegnummer
        End Get
        Set(value As String)
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)
            _realObject.ReferenzBelegnummer = value
        End Set
    End Property

    Public Property sReferenzText As String Implements zalreTec.abaZkReferenz.sReferenzText
        Get
            Return _realObject.ReferenzText
        End Get
        Set(value As String)
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)
            _realObject.ReferenzText = value
        End Set
    End Property

    Public Function GetReferenzKey(zr As zalreTec.abaZkReferenz) As String Implements zalreTec.abaZkReferenz.GetReferenzKey
        ' Although this is an instance member, it ignores this object and computes the key of zr
        ' through the shared entity method; ReferenzKey below gives this object's own key.
        Return Entities.ZusatzkostenReferenz.GetReferenzKey(DirectCast(zr, ZusatzkostenReferenz).GetRealObject)
    End Function

    Public ReadOnly Property ReferenzKey As String Implements zalreTec.abaZkReferenz.ReferenzKey
        Get
            Return _realObject.ReferenzKey
        End Get
    End Property

    ''' <summary>
    ''' The members whose names end in A are two-argument forms. They compare objA and objB through
    ''' shared entity methods and never look at this instance. The forms without A compare this
    ''' instance's entity with source.
    ''' </summary>
    Public Function EqualsBelegReferenzA(objA As zalreTec.abaZkReferenz, objB As zalreTec.abaZkReferenz) As Boolean Implements zalreTec.abaZkReferenz.EqualsBelegReferenzA
        Return Entities.ZusatzkostenReferenz.EqualsBelegReferenz(DirectCast(objA, ZusatzkostenReferenz).GetRealObject, DirectCast(objB, ZusatzkostenReferenz).GetRealObject)
    End Function

    Public Function EqualsBelegReferenz(source As zalreTec.abaZkReferenz) As Boolean Implements zalreTec.abaZkReferenz.EqualsBelegReferenz
        Return _realObject.EqualsBelegReferenz(DirectCast(source, ZusatzkostenReferenz).GetRealObject)
    End Function

    Public Function EqualsReferenzA(objA As zalreTec.abaZkReferenz, objB As zalreTec.abaZkReferenz) As Boolean Implements zalreTec.abaZkReferenz.EqualsReferenzA
        Return Entities.ZusatzkostenReferenz.EqualsReferenz(DirectCast(objA, ZusatzkostenReferenz).GetRealObject, DirectCast(objB, ZusatzkostenReferenz).GetRealObject)
    End Function

    Public Function EqualsReferenz(source As zalreTec.abaZkReferenz) As Boolean Implements zalreTec.abaZkReferenz.EqualsReferenz
        Return _realObject.EqualsReferenz(DirectCast(source, ZusatzkostenReferenz).GetRealObject)
    End Function

    ''' <summary>
    ''' objA and objB are declared ByRef to match the COM interface, but the method only reads them.
    ''' </summary>
    Public Function EqualsA(ByRef objA As zalreTec.abaZkReferenz, ByRef objB As zalreTec.abaZkReferenz) As Boolean Implements zalreTec.abaZkReferenz.EqualsA
        Return Entities.ZusatzkostenReferenz.Equals(DirectCast(objA, ZusatzkostenReferenz).GetRealObject, DirectCast(objB, ZusatzkostenReferenz).GetRealObject)
    End Function

    Public Function Equals(source As zalreTec.abaZkReferenz) As Boolean Implements zalreTec.abaZkReferenz.Equals
        Return _realObject.Equals(DirectCast(source, ZusatzkostenReferenz).GetRealObject)
    End Function

    Public Sub CopyTo(oDest As zalreTec.abaZkReferenz) Implements zalreTec.abaZkReferenz.CopyTo
        ' CopyTo writes into the entity behind oDest, so oDest needs an entity. An oDest created
        ' with the default constructor of this class always has one.
        _realObject.CopyTo(DirectCast(oDest, ZusatzkostenReferenz).GetRealObject)
    End Sub

    Public Function Clone() As zalreTec.abaZkReferenz Implements zalreTec.abaZkReferenz.Clone
        ' The clone entity is wrapped in a new instance, so the copy and the original have
        ' separate wrappers.
        Return New ZusatzkostenReferenz(_realObject.Clone)
    End Function

End Class
