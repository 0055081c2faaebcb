Imports System.Runtime.InteropServices

''' <summary>
''' The batches of a pallet line (batch and quantity) as COM object.
''' </summary>
<ProgId("lorroNix.abaChargen")>
<ComDefaultInterface(GetType(lorroNix._abaChargen))>
<Guid("9e8d7c6b-5a49-4382-a1b0-c9d8e7f6a5b4")>
<ClassInterface(ClassInterfaceType.None)>
Public Class abaChargen
    Implements lorroNix.abaChargen

    ''' <summary>
    ''' The engine collection behind the COM face. It is set once in a constructor, and Count, Item,
    ''' Add and the export all go through it.
    ''' </summary>
    Private ReadOnly _realObject As ChargenCollection

    ''' <summary>
    ''' Public parameterless constructor, which COM needs to create the object by ProgId. It starts
    ''' with an empty engine collection.
    ''' </summary>
    Public Sub New()
        _realObject = New ChargenCollection()
    End Sub

    ''' <summary>
    ''' Wraps a given engine collection, so Count, Item and Add then act on that collection.
    ''' </summary>
    Public Sub New(ByVal realObject As ChargenCollection)
        _realObject = realObject
    End Sub

    ''' <summary>
    ''' Lets .NET callers reach the engine collection behind the COM wrapper.
    ''' </summary>
    Public Function GetRealObject() As ChargenCollection
        Return _realObject
    End Function

    Public ReadOnly Property Count As Integer Implements lorroNix._abaChargen.Count
        Get
            Return _realObject.Count
        End Get
    End Property

    ''' <summary>
    ''' Builds a new Interop90 wrapper on each read, so two reads of the same index give distinct
    ''' wrapper objects. The index goes straight to the engine collection, which sets the base and
    ''' the range checks.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal Index As Integer) As OLAbfILager90.ChargenEintrag Implements lorroNix._abaChargen.Item
        Get
            Return New Sagede.OfficeLine.Wawi.LagerEngine.Interop90.ChargenEintrag(_realObject(Index))
        End Get
    End Property

    ''' <summary>
    ''' Each call appends one engine entry built from the batch name and the quantity. The quantity
    ''' goes in unchanged, with no rounding or sign check here.
    ''' </summary>
    Public Sub Add(ByVal sCharge As String, ByVal cMenge As Decimal) Implements lorroNix._abaChargen.Add
        Sagede.Core.Tools.COMInteropHelper.HandleString(sCharge)
        _realObject.Add(New Sagede.OfficeLine.Wawi.LagerEngine.ChargenEintrag() With {.Charge = sCharge, .Menge = cMenge})
    End Sub

    ''' <summary>
    ''' Copies the entries into a fresh engine collection with AddRange and wraps that. Adding to
    ''' the returned list therefore does not add to this object's collection.
    ''' </summary>
    Public Function goGetChargenEintraegeCollection() As OLAbfILager90.ChargenEintraege Implements lorroNix._abaChargen.goGetChargenEintraegeCollection
        Dim col As New Sagede.OfficeLine.Wawi.LagerEngine.ChargenEintragCollection()
        col.AddRange(_realObject)
        Return New Sagede.OfficeLine.Wawi.LagerEngine.Interop90.ChargenEintragCollection(col)
    End Function
End Class
