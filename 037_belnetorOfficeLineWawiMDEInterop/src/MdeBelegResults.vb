' Exposes a collection of MdeBelegResult objects to COM clients by wrapping a belnetor
' MdeBelegResults list and returning a new MdeBelegResult wrapper for each element read. The base
' VBCollectionBase gets the raw list, enumerator and keyed lookup through the three protected
' overrides, while Count and Item serve the COM interface directly. The wrapped list is the only
' state, and the parameterless constructor starts it empty.
Imports belteBex
Imports Sagede.OfficeLine.Interop90

''' <summary>
''' ProxyPattern Object for the Real Types
''' </summary>
''' <remarks></remarks>
<System.Runtime.InteropServices.ProgId("belteBex.MdeBelegResults"),
   System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None),
   System.Runtime.InteropServices.ComDefaultInterface(GetType(belteBex._MdeBelegResults)),
   System.Runtime.InteropServices.Guid("a0ba7b21-2dae-4675-931d-79e5c5730f57")>
Public Class MdeBelegResults
    Inherits VBCollectionBase(Of MdeBelegResult, belnetor.OfficeLine.Wawi.MDE.MdeBelegResult)
    Implements belteBex.MdeBelegResults

    ''' <summary>
    ''' Shared by Item, Count and the base class overrides; GetRealList replaces a Nothing value
    ''' with an empty list.
    ''' </summary>
    Private _realObject As belnetor.OfficeLine.Wawi.MDE.MdeBelegResults

    Public Sub New()
        _realObject = New belnetor.OfficeLine.Wawi.MDE.MdeBelegResults
    End Sub

    Public Sub New(realObject As belnetor.OfficeLine.Wawi.MDE.MdeBelegResults)
        _realObject = realObject
    End Sub

    Public Function GetRealObject() As belnetor.OfficeLine.Wawi.MDE.MdeBelegResults
        Return _realObject
    End Function

    ''' <summary>
    ''' All three enumerator entry points end in the base enumerator. For Each therefore yields
    ''' each result wrapped in MdeBelegResult, as Item does.
    ''' </summary>
    Public Function GetEnumerator1() As System.Collections.IEnumerator Implements belteBex.MdeBelegResults.GetEnumerator
        Return MyBase.GetEnumerator()
    End Function

    Private Function GetEnumeratorIEnumerable() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return GetEnumerator1()
    End Function

    Public Function GetEnumerator() As System.Collections.IEnumerator
        Return GetEnumerator1()
    End Function


    ''' <summary>
    ''' Goes through GetRealList, so a wrapper built around Nothing reports 0 instead of failing.
    ''' </summary>
    Public ReadOnly Property Count() As Integer Implements belteBex.MdeBelegResults.Count
        Get
            Return GetRealList.Count
        End Get
    End Property


    ''' <summary>
    ''' Each read builds a fresh wrapper, so two reads of the same index return distinct objects; a
    ''' Nothing element comes back as Nothing.
    ''' </summary>
    Public Overloads ReadOnly Property Item(ByVal Index As Integer) As belteBex.MdeBelegResult Implements belteBex.MdeBelegResults.Item
        Get
            If _realObject(Index) Is Nothing Then Return Nothing Else Return New MdeBelegResult(_realObject(Index))
        End Get
    End Property

    Protected Overrides ReadOnly Property GetRealEnumerator() As System.Collections.IEnumerator
        Get
            Return _realObject.GetEnumerator
        End Get
    End Property

    ''' <summary>
    ''' Lookup by string key never finds an element; it returns Nothing for every key.
    ''' </summary>
    Protected Overrides ReadOnly Property GetRealItem(ByVal index As String) As belnetor.OfficeLine.Wawi.MDE.MdeBelegResult
        Get
            Call Sagede.Core.Tools.COMInteropHelper.HandleString(index)

            Return Nothing
        End Get
    End Property

    Protected Overrides ReadOnly Property GetRealList() As System.Collections.Generic.IList(Of belnetor.OfficeLine.Wawi.MDE.MdeBelegResult)
        Get
            If _realObject Is Nothing Then _realObject = New belnetor.OfficeLine.Wawi.MDE.MdeBelegResults

            Return _realObject
        End Get
    End Property


End Class
