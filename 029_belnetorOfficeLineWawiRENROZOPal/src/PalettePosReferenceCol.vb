' Exposes a collection of palette position references to COM on top of a
' PalettePosReferenceCollection, which holds all of the state. The VBCollectionBase base reaches
' that collection through the overridden GetRealEnumerator, GetRealItem and GetRealList. Some
' members call the underlying collection directly, while enumeration, indexed access and removal
' by position go through the base. Key lookups check Contains first and yield Nothing for unknown
' keys. Items and collections passed in from COM must be this library's wrapper types, because
' they are unwrapped with DirectCast.
Imports Sagede.OfficeLine.Interop90
<System.Runtime.InteropServices.ProgId("lorroNix.abaPalPosReferenzen")> _
<System.Runtime.InteropServices.Guid("fbd08893-ea40-4cf0-a5ef-8ba03066a45a")> _
<System.Runtime.InteropServices.ComDefaultInterface(GetType(lorroNix._abaPalPosReferenzen))> _
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
Public Class PalettePosReferenceCol
    Inherits VBCollectionBase(Of PalettePosReference, belnetor.OfficeLine.Integration.Paletten.IPalettePosReference)
    Implements lorroNix.abaPalPosReferenzen


    ''' <summary>
    ''' GetRealObject and the base class overrides all hand out this same instance, so changes made
    ''' through either path are visible through the other.
    ''' </summary>
    Private _realCollection As PalettePosReferenceCollection


    ''' <summary>
    ''' Starts with an empty underlying collection, so the object is usable right after COM creation
    ''' without any initialization call.
    ''' </summary>
    Public Sub New()
        Me._realCollection = New PalettePosReferenceCollection
    End Sub


    Public Sub New(ByVal realCollection As PalettePosReferenceCollection)
        Me._realCollection = realCollection
    End Sub

    Public Function GetRealObject() As PalettePosReferenceCollection
        Return Me._realCollection
    End Function

    Protected Overrides ReadOnly Property GetRealEnumerator() As System.Collections.IEnumerator
        Get
            Return Me._realCollection.GetEnumerator
        End Get
    End Property

    ''' <summary>
    ''' Checks Contains before indexing, so an unknown key returns Nothing to the base class.
    ''' </summary>
    Protected Default Overrides ReadOnly Property GetRealItem(ByVal key As String) As belnetor.OfficeLine.Integration.Paletten.IPalettePosReference
        Get
            Sagede.Core.Tools.COMInteropHelper.HandleString(key)
            If Me._realCollection.Contains(key) Then
                Return Me._realCollection.Item(key)
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returned without a cast, which compiles only because PalettePosReferenceCollection
    ''' implements IList of IPalettePosReference.
    ''' </summary>
    Protected Overrides ReadOnly Property GetRealList() As System.Collections.Generic.IList(Of belnetor.OfficeLine.Integration.Paletten.IPalettePosReference)
        Get
            Return Me._realCollection
        End Get
    End Property

    Public Sub Add(ByVal oItem As lorroNix.abaPalPosRef) Implements lorroNix.abaPalPosReferenzen.Add
        Me._realCollection.Add(DirectCast(oItem, PalettePosReference).GetRealObject)
    End Sub

    Public ReadOnly Property Count() As Integer Implements lorroNix.abaPalPosReferenzen.Count
        Get
            Return Me._realCollection.Count
        End Get
    End Property

    ''' <summary>
    ''' The COM GetEnumerator and IEnumerable.GetEnumerator both route through GetEnumerator1 to the
    ''' base enumerator, so COM and .NET loops see the same sequence.
    ''' </summary>
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements lorroNix._abaPalPosReferenzen.GetEnumerator
        Return Me.GetEnumerator1
    End Function

    Public Function GetEnumerator1() As System.Collections.IEnumerator
        Return MyBase.GetEnumerator
    End Function

    Private Function IEnumerable_GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return Me.GetEnumerator1
    End Function

    ''' <summary>
    ''' Kept Private so that indexed access is reachable only through the COM interface, and it
    ''' delegates to the base Item.
    ''' </summary>
    Private ReadOnly Property Item(ByVal Index As Integer) As lorroNix.abaPalPosRef Implements lorroNix._abaPalPosReferenzen.Item
        Get
            Return MyBase.Item(Index)
        End Get
    End Property

    ''' <summary>
    ''' Unlike GetRealItem, this wraps the found item in a new PalettePosReference, so repeated
    ''' calls return distinct wrappers around the same reference.
    ''' </summary>
    Public Function oItemByKey(ByVal sKey As String) As lorroNix.abaPalPosRef Implements lorroNix.abaPalPosReferenzen.oItemByKey
        Sagede.Core.Tools.COMInteropHelper.HandleString(sKey)
        If Me._realCollection.Contains(sKey) Then
            Return New PalettePosReference(Me._realCollection.Item(sKey))
        Else
            Return Nothing
        End If
    End Function

    Public Sub Remove(ByVal lIndex As Integer) Implements lorroNix.abaPalPosReferenzen.Remove
        ' Removal by position goes through the base class, whereas RemoveByKey calls the
        ' underlying collection directly.
        MyBase.RemoveAt(lIndex)
    End Sub

    Public Sub RemoveByKey(ByVal sKey As String) Implements lorroNix.abaPalPosReferenzen.RemoveByKey
        Sagede.Core.Tools.COMInteropHelper.HandleString(sKey)
        Me._realCollection.Remove(sKey)
    End Sub

    Public Sub Merge(ByVal oReferenzen As lorroNix.abaPalPosReferenzen, ByVal bMergeBestand As Boolean) Implements lorroNix.abaPalPosReferenzen.Merge
        ' A Nothing argument is silently ignored, and any other argument must be a
        ' PalettePosReferenceCol or DirectCast throws.
        If oReferenzen Is Nothing Then Return

        Me._realCollection.Merge(DirectCast(oReferenzen, PalettePosReferenceCol).GetRealObject, bMergeBestand)
    End Sub

    ''' <summary>
    ''' All three reserve members call the underlying Reserve, and overload resolution picks the
    ''' version by argument type: a Decimal base quantity, an unwrapped batch entry collection or an
    ''' unwrapped serial number collection.
    ''' </summary>
    Public Sub Reserve(ByVal MengeBasis As Decimal) Implements lorroNix.abaPalPosReferenzen.Reserve
        Me._realCollection.Reserve(MengeBasis)
    End Sub

    Public Sub ReserveChargen(ByVal Chargen As OLAbfILager90.ChargenEintraege) Implements lorroNix.abaPalPosReferenzen.ReserveChargen
        Me._realCollection.Reserve(DirectCast(Chargen, Sagede.OfficeLine.Wawi.LagerEngine.Interop90.ChargenEintragCollection).GetRealObject)
    End Sub

    Public Sub ReserveSerienNr(ByVal SerienNrn As OLAbfILager90.SeriennummernEintraege) Implements lorroNix.abaPalPosReferenzen.ReserveSerienNr
        Me._realCollection.Reserve(DirectCast(SerienNrn, Sagede.OfficeLine.Wawi.LagerEngine.Interop90.SeriennummernEintragCollection).GetRealObject)
    End Sub

    Public Sub Sort(ByVal sortBy As lorroNix.PalettenPosRefSortModeEnum) Implements lorroNix.abaPalPosReferenzen.Sort
        Me._realCollection.Sort(sortBy)
    End Sub

    Public Property istManuell() As Boolean Implements lorroNix.abaPalPosReferenzen.istManuell
        Get
            Return Me._realCollection.IstManuell
        End Get
        Set(ByVal value As Boolean)
            Me._realCollection.IstManuell = value
        End Set
    End Property

    Public Function MengeBasisReserved() As Decimal Implements lorroNix.abaPalPosReferenzen.MengeBasisReserved
        Return Me._realCollection.MengeBasisReserved()
    End Function

    Public Sub Clear() Implements lorroNix.abaPalPosReferenzen.Clear
        Me._realCollection.Clear()
    End Sub
End Class
