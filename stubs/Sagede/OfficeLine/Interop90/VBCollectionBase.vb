' Stand-in for the ERP host SDK's base of COM list wrappers
' (Sagede.OfficeLine.Interop90.VBCollectionBase(Of TWrapper, TReal)). A derived class hands in
' its .NET list; the base reads it and builds a TWrapper around each item with New TWrapper(real).
Imports System.Reflection

Namespace Sagede.OfficeLine.Interop90

    Public MustInherit Class VBCollectionBase(Of TWrapper, TReal)
        Implements IEnumerable

        ''' <summary>The wrapped .NET list.</summary>
        Protected MustOverride ReadOnly Property GetRealList As IList(Of TReal)

        ''' <summary>Walks the wrapped .NET items.</summary>
        Protected MustOverride ReadOnly Property GetRealEnumerator As IEnumerator

        ''' <summary>The .NET item stored under a key.</summary>
        Protected MustOverride ReadOnly Property GetRealItem(key As String) As TReal

        ''' <summary>
        ''' A string index is a key (GetRealItem), any other a 0-based position in GetRealList.
        ''' Every read builds a new wrapper.
        ''' </summary>
        Default Public ReadOnly Property Item(index As Object) As TWrapper
            Get
                If TypeOf index Is String Then Return Wrap(GetRealItem(CStr(index)))
                Return Wrap(GetRealList(Convert.ToInt32(index)))
            End Get
        End Property

        Public ReadOnly Property nCount As Integer
            Get
                Return GetRealList.Count
            End Get
        End Property

        Public Sub RemoveAt(index As Integer)
            GetRealList.RemoveAt(index)
        End Sub

        ''' <summary>Walks GetRealEnumerator and hands out a wrapper for each item.</summary>
        Public Overridable Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return WrapAll(GetRealEnumerator).GetEnumerator()
        End Function

        Private Iterator Function WrapAll(items As IEnumerator) As IEnumerable(Of TWrapper)
            While items.MoveNext()
                Yield Wrap(CType(items.Current, TReal))
            End While
        End Function

        Protected Shared Function Wrap(real As TReal) As TWrapper
            If real Is Nothing Then Return Nothing
            Return CType(Activator.CreateInstance(GetType(TWrapper), BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic, Nothing, New Object() {real}, Nothing), TWrapper)
        End Function

    End Class

End Namespace
