Imports System.Runtime.InteropServices

''' <summary>
''' The load carriers (or layer separators) of a pallet or label job as COM list of jallaRexPos.
''' </summary>
<ProgId("lorroNix.jallaRexCol")>
<ComDefaultInterface(GetType(lorroNix._jallaRexCol))>
<Guid("3b0f6f1e-8a2c-4f7e-9f43-1c2d5e6a7b81")>
<ClassInterface(ClassInterfaceType.None)>
Public Class jallaRexCol
    Inherits Sagede.OfficeLine.Interop90.VBCollectionBase(Of jallaRexPos, Ladungstraeger)
    Implements lorroNix.jallaRexCol

    ''' <summary>
    ''' The engine list that VBCollectionBase is given through GetRealList and GetRealEnumerator.
    ''' Count and Add here use it directly.
    ''' </summary>
    Private ReadOnly _realObject As LadungstraegerCollection

    ''' <summary>
    ''' Parameterless for COM creation; starts with an empty list.
    ''' </summary>
    Public Sub New()
        _realObject = New LadungstraegerCollection()
    End Sub

    Public Sub New(ByVal realObject As LadungstraegerCollection)
        _realObject = realObject
    End Sub

    Public Function GetRealObject() As LadungstraegerCollection
        Return _realObject
    End Function

    ''' <summary>
    ''' Supplies the same wrapped list to VBCollectionBase that Count and Add use here. MyBase.Item
    ''' and MyBase.RemoveAt are the base-class calls in this class.
    ''' </summary>
    Protected Overrides ReadOnly Property GetRealList() As IList(Of Ladungstraeger)
        Get
            Return _realObject
        End Get
    End Property

    Protected Overrides ReadOnly Property GetRealEnumerator() As IEnumerator
        Get
            Return _realObject.GetEnumerator()
        End Get
    End Property

    ''' <summary>
    ''' Matches Kennzeichen by equality and returns the first match, or Nothing when none matches. A
    ''' second carrier with the same Kennzeichen is never reached by key.
    ''' </summary>
    Protected Overrides ReadOnly Property GetRealItem(ByVal key As String) As Ladungstraeger
        Get
            Return _realObject.FirstOrDefault(Function(l) l.Kennzeichen = key)
        End Get
    End Property

    Public ReadOnly Property Count As Integer Implements lorroNix._jallaRexCol.Count
        Get
            Return _realObject.Count
        End Get
    End Property

    ''' <summary>
    ''' Private, so it is reachable only as the COM member Item. It returns the base indexer's
    ''' result typed as jallaRexPos, the first type argument of VBCollectionBase.
    ''' </summary>
    Private ReadOnly Property ComItem(ByVal Index As Integer) As lorroNix.jallaRexPos Implements lorroNix._jallaRexCol.Item
        Get
            Return MyBase.Item(Index)
        End Get
    End Property

    Public Sub Add(ByVal oItem As lorroNix.jallaRexPos) Implements lorroNix._jallaRexCol.Add
        ' The DirectCast requires the concrete jallaRexPos class: any other implementation of the
        ' interface throws InvalidCastException. Only the engine object is stored, not the
        ' wrapper.
        _realObject.Add(DirectCast(oItem, jallaRexPos).GetRealObject())
    End Sub

    Public Sub Remove(ByVal lIndex As Integer) Implements lorroNix._jallaRexCol.Remove
        ' Removal by position goes through the base class's RemoveAt, not through the list
        ' directly.
        MyBase.RemoveAt(lIndex)
    End Sub

    ''' <summary>
    ''' One method both overrides the base enumerator and implements the COM member, returning the
    ''' base class's enumerator.
    ''' </summary>
    Public Overrides Function GetEnumerator() As IEnumerator Implements lorroNix._jallaRexCol.GetEnumerator
        Return MyBase.GetEnumerator()
    End Function
End Class
