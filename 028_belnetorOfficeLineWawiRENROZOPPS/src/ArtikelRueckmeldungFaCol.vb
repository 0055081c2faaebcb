' Presents the per-order feedback items of an article feedback to COM as ArtikelRueckmeldungFa
' wrappers over a belnetor ArtikelRueckmeldungFaCol. Items are keyed by integer. AddWithKey writes
' the key onto the item before adding it, and ItemByKey and the base-class lookup both read
' through the underlying integer indexer. Besides adding, removing, counting and clearing, the
' collection forwards a total feedback quantity and a text form from the underlying collection.
' Item and enumeration are served by VBCollectionBase through the three protected overrides at the
' end.
Imports Sagede.OfficeLine.Interop90
Imports System.Runtime.InteropServices
Imports brileVo
Imports Sagede.Core.Tools
<ClassInterface(ClassInterfaceType.None)>
<ProgId("brileVo.ArtikelRueckmeldungFaCol")>
<ComDefaultInterface(GetType(brileVo.ArtikelRueckmeldungFaCol))>
<Guid("69145ca9-76e5-47b5-8a1f-e086b1fb2a78")>
Public Class ArtikelRueckmeldungFaCol
    Inherits VBCollectionBase(Of ArtikelRueckmeldungFa, belnetor.OfficeLine.Wawi.RENROZO.PPS.ArtikelRueckmeldungFa)
    Implements brileVo.ArtikelRueckmeldungFaCol


    ''' <summary>
    ''' Backing collection. Only GetRealList guards it against Nothing.
    ''' </summary>
    Private _realObject As belnetor.OfficeLine.Wawi.RENROZO.PPS.ArtikelRueckmeldungFaCol

    Public Sub New()

        MyBase.New()
        _realObject = New belnetor.OfficeLine.Wawi.RENROZO.PPS.ArtikelRueckmeldungFaCol()
    End Sub

    Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.RENROZO.PPS.ArtikelRueckmeldungFaCol)

        MyBase.New()
        _realObject = realObject
    End Sub

    ''' <summary>
    ''' Common path for the COM GetEnumerator and the private IEnumerable implementation.
    ''' </summary>
    Public Function GetEnumerator1() As System.Collections.IEnumerator

        Return MyBase.GetEnumerator()

    End Function


    Private Function GetEnumerator2() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator

        Return GetEnumerator1

    End Function

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements brileVo.ArtikelRueckmeldungFaCol.GetEnumerator

        Return GetEnumerator1()

    End Function

    Public Default Overloads ReadOnly Property Item(ByVal index As Integer) As brileVo.ArtikelRueckmeldungFa Implements brileVo.ArtikelRueckmeldungFaCol.Item

        Get
            Return MyBase.Item(index)
        End Get
    End Property


    Public Function GetRealObject() As belnetor.OfficeLine.Wawi.RENROZO.PPS.ArtikelRueckmeldungFaCol

        Return _realObject

    End Function

    ''' <summary>
    ''' CType fails with InvalidCastException for any object other than this assembly's
    ''' ArtikelRueckmeldungFa.
    ''' </summary>
    Public Sub Add(ByVal item As brileVo.ArtikelRueckmeldungFa) Implements brileVo.ArtikelRueckmeldungFaCol.Add

        _realObject.Add(CType(item, ArtikelRueckmeldungFa).GetRealObject())

    End Sub

    ''' <summary>
    ''' The integer key is stored on the underlying item through CollectionKey, and then the item is
    ''' added. Adding the same item again with a different key overwrites the earlier key on that
    ''' object.
    ''' </summary>
    Public Sub AddWithKey(ByVal item As brileVo.ArtikelRueckmeldungFa, ByVal key As Integer) Implements brileVo.ArtikelRueckmeldungFaCol.AddWithKey
        CType(item, ArtikelRueckmeldungFa).GetRealObject.CollectionKey = key
        _realObject.Add(CType(item, ArtikelRueckmeldungFa).GetRealObject)
    End Sub

    Public ReadOnly Property Count As Integer Implements brileVo.ArtikelRueckmeldungFaCol.Count
        Get
            Return _realObject.Count
        End Get
    End Property

    ''' <summary>
    ''' Uses the underlying integer indexer and builds a fresh wrapper on each call.
    ''' </summary>
    Public Function ItemByKey(ByVal key As Integer) As brileVo.ArtikelRueckmeldungFa Implements brileVo.ArtikelRueckmeldungFaCol.ItemByKey
        Return New ArtikelRueckmeldungFa(_realObject.Item(key))
    End Function

    ''' <summary>
    ''' The index goes unchanged to IList.RemoveAt.
    ''' </summary>
    Public Sub Remove(ByVal index As Integer) Implements brileVo.ArtikelRueckmeldungFaCol.Remove
        _realObject.RemoveAt(index)
    End Sub


    ''' <summary>
    ''' The underlying collection produces the total, and nothing is summed here.
    ''' </summary>
    Public Function GesamtmengeRM() As Decimal Implements brileVo.ArtikelRueckmeldungFaCol.GesamtmengeRM
        Return _realObject.GesamtmengeRM()
    End Function
    ''' <summary>
    ''' Declared Overloads rather than Overrides, so Object.ToString is not replaced. A .NET caller
    ''' holding this object as Object gets the default text, while calls through the COM interface
    ''' reach this member.
    ''' </summary>
    Public Overloads Function ToString() As String Implements brileVo.ArtikelRueckmeldungFaCol.ToString
        Return _realObject.ToString
    End Function

    Protected Overrides ReadOnly Property GetRealEnumerator As IEnumerator

        Get
            Return _realObject.GetEnumerator

        End Get
    End Property

    ''' <summary>
    ''' The base class supplies a string, and CInt converts it for the integer indexer. For example,
    ''' "42" finds the same item as ItemByKey(42), while a non-numeric string throws
    ''' InvalidCastException.
    ''' </summary>
    Protected Overrides ReadOnly Property GetRealItem(index As String) As belnetor.OfficeLine.Wawi.RENROZO.PPS.ArtikelRueckmeldungFa

        Get
            COMInteropHelper.HandleString(index)
            Return _realObject.Item(CInt(index))

        End Get
    End Property

    ''' <summary>
    ''' Recreates an empty underlying collection when _realObject is Nothing. No other member
    ''' performs this check.
    ''' </summary>
    Protected Overrides ReadOnly Property GetRealList As IList(Of belnetor.OfficeLine.Wawi.RENROZO.PPS.ArtikelRueckmeldungFa)

        Get
            If _realObject Is Nothing Then
                _realObject = New belnetor.OfficeLine.Wawi.RENROZO.PPS.ArtikelRueckmeldungFaCol()
            End If

            Return _realObject

        End Get
    End Property
    Public Sub Clear() Implements brileVo.ArtikelRueckmeldungFaCol.Clear
        _realObject.Clear()
    End Sub


    
End Class
