' Presents a collection of planning intervals to COM, addressable both by date and by position.
' Item, Exists and RemoveByDate work by date, and they, Add, Count and the string methods go
' straight to the wrapped collection. Enumeration, ItemByIndex and RemoveAt go through the
' inherited collection base, which this class supplies by overriding the three GetReal members at
' the end. Items added from COM must be this assembly's interval wrappers.
Imports System.Runtime.InteropServices
Imports selveZo

Namespace belnetor.OfficeLine.Wawi.RENROZO.PPS.Grobplan.Interop
    <ProgId("selveZo.GrobplanIntervallCol")>
    <ComDefaultInterface(GetType(_GrobplanIntervallCol))>
    <Guid("eace6fa0-5e6a-49b6-83e4-029dbf657389")>
    <ClassInterface(ClassInterfaceType.None)>
    Public Class GrobplanIntervallCollection
        Inherits Sagede.OfficeLine.Interop90.VBCollectionBase(Of GrobplanIntervall, Grobplan.GrobplanIntervall)
        Implements GrobplanIntervallCol

        ''' <summary>
        ''' Both routes act on this one list, so a change made by date is seen by position and by
        ''' enumeration. The Is Nothing test in GetRealList shows it is a reference type, so
        ''' wrapping shares the list.
        ''' </summary>
        Private _realObject As Grobplan.GrobplanIntervallCollection

        Public Sub New()
            _realObject = New Grobplan.GrobplanIntervallCollection
        End Sub

        Public Sub New(realObject As Grobplan.GrobplanIntervallCollection)
            _realObject = realObject
        End Sub

        ''' <summary>
        ''' The COM, non-generic IEnumerable and public enumerator entry points all end in the
        ''' collection base's GetEnumerator.
        ''' </summary>
        Overloads Function GetEnumerator1() As IEnumerator Implements _GrobplanIntervallCol.GetEnumerator
            Return MyBase.GetEnumerator()
        End Function

        Private Function IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator1()
        End Function

        Public Overloads Function GetEnumerator() As IEnumerator
            Return GetEnumerator1()
        End Function


        ''' <summary>
        ''' Private, so reachable only through the COM interface. It looks up by date through the
        ''' wrapped collection's indexer and builds a new wrapper on each call, so two reads of the
        ''' same date give two distinct wrapper objects.
        ''' </summary>
        Private ReadOnly Property Item(Index As Date) As selveZo.GrobplanIntervall Implements _GrobplanIntervallCol.Item
            Get
                Dim realIntervall As Grobplan.GrobplanIntervall = _realObject(Index)
                Return New GrobplanIntervall(realIntervall)
            End Get
        End Property

        Private Overloads ReadOnly Property ItemByIndex(Index As Integer) As selveZo.GrobplanIntervall Implements _GrobplanIntervallCol.ItemByIndex
            Get
                Return MyBase.item(Index)
            End Get
        End Property

        Function GetRealObject() As Grobplan.GrobplanIntervallCollection
            Return _realObject
        End Function

        Overloads Sub Add(oItem As selveZo.GrobplanIntervall) Implements _GrobplanIntervallCol.Add
            ' The argument must be this assembly's GrobplanIntervall wrapper, otherwise DirectCast
            ' throws; only the unwrapped interval is stored.
            _realObject.Add(DirectCast(oItem, Interop.GrobplanIntervall).GetRealObject)
        End Sub


        Overloads ReadOnly Property Count As Integer Implements _GrobplanIntervallCol.Count
            Get
                Return _realObject.Count
            End Get
        End Property

        Sub RemoveByDate(index As Date) Implements _GrobplanIntervallCol.RemoveByDate
            _realObject.Remove(index)
        End Sub

        Overloads Sub RemoveAt(index As Integer) Implements _GrobplanIntervallCol.RemoveAt
            MyBase.RemoveAt(index)
        End Sub


        Protected Overrides ReadOnly Property GetRealEnumerator As IEnumerator
            Get
                Return _realObject.GetEnumerator
            End Get
        End Property

        ''' <summary>
        ''' The index arrives as a string and is converted with CInt before it reaches the wrapped
        ''' collection's Integer indexer. For example, "2" selects position 2, "2.5" rounds to 2,
        ''' and non-numeric text throws InvalidCastException.
        ''' </summary>
        Protected Overrides ReadOnly Property GetRealItem(index As String) As Grobplan.GrobplanIntervall
            Get
                Sagede.Core.Tools.COMInteropHelper.HandleString(index)
                Return _realObject(CInt(index))
            End Get
        End Property

        Protected Overrides ReadOnly Property GetRealList As IList(Of Grobplan.GrobplanIntervall)
            Get
                If _realObject Is Nothing Then
                    _realObject = Nothing
                End If
                Return _realObject
            End Get
        End Property

        Public Overloads Function Exists(key As Date) As Boolean Implements _GrobplanIntervallCol.Exists
            Return _realObject.Contains(key)
        End Function

        ''' <summary>
        ''' Both string methods run the separator through the interop string helper, then let the
        ''' wrapped collection build the text from that separator and the culture flag.
        ''' </summary>
        Function IntervallToString(useInvariantCulture As Boolean, separator As String) As String Implements _GrobplanIntervallCol.IntervallToString
            Sagede.Core.Tools.COMInteropHelper.HandleString(separator)
            Return _realObject.IntervallToString(useInvariantCulture, separator)
        End Function

        Function ToString(useInvariantCulture As Boolean, separator As String) As String Implements _GrobplanIntervallCol.ToString
            Sagede.Core.Tools.COMInteropHelper.HandleString(separator)
            Return _realObject.ToString(useInvariantCulture, separator)
        End Function
    End Class
End Namespace
