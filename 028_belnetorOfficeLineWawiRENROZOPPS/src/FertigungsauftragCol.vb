' Presents a list of production orders to COM as braraLia wrappers over a belnetor
' FertigungsauftragCol held in _realObject. Add unwraps the item, and Count and Remove call the
' underlying list directly. Item and enumeration go through VBCollectionBase, which gets the
' underlying enumerator, item lookup and list from the three protected overrides at the end.
Imports Sagede.OfficeLine.Interop90
Imports System.Runtime.InteropServices
Imports brileVo
Imports Sagede.Core.Tools

''' <summary>
''' COM collection of production orders. braraLia is the .NET item wrapper exposed to COM as rendaTro.
''' </summary>
<ClassInterface(ClassInterfaceType.None)>
<ProgId("brileVo.rendaTroCol")>
<ComDefaultInterface(GetType(brileVo._rendaTroCol))>
<Guid("ec2097d3-be4e-4986-ba47-29990923424a")>
Public Class FertigungsauftragCol
    Inherits VBCollectionBase(Of braraLia, belnetor.OfficeLine.Wawi.RENROZO.PPS.braraLia)
    Implements brileVo.rendaTroCol


    ''' <summary>
    ''' Backing list. Only GetRealList guards it against being Nothing.
    ''' </summary>
    Private _realObject As belnetor.OfficeLine.Wawi.RENROZO.PPS.FertigungsauftragCol


    Public Sub New()

        MyBase.New()
        _realObject = New belnetor.OfficeLine.Wawi.RENROZO.PPS.FertigungsauftragCol()

    End Sub


    Public Sub New(realObject As belnetor.OfficeLine.Wawi.RENROZO.PPS.FertigungsauftragCol)

        MyBase.New()
        _realObject = realObject

    End Sub

    Public Function GetRealObject() As belnetor.OfficeLine.Wawi.RENROZO.PPS.FertigungsauftragCol
        Return _realObject
    End Function

    Public Sub Add(Item As brileVo.rendaTro) Implements brileVo.rendaTroCol.Add
        ' Item must be this assembly's braraLia wrapper, or CType fails.
        _realObject.Add(CType(Item, braraLia).GetRealObject())
    End Sub

    Public ReadOnly Property Count As Integer Implements brileVo.rendaTroCol.Count
        Get
            Return _realObject.Count
        End Get
    End Property

    Public Sub Remove(index As Integer) Implements brileVo.rendaTroCol.Remove
        ' The index goes unchanged to IList.RemoveAt.
        _realObject.RemoveAt(index)
    End Sub

    ''' <summary>
    ''' Declared Shadows, so it hides every Item member of the base class by name, not just the
    ''' integer one.
    ''' </summary>
    Default Public Shadows ReadOnly Property Item(index As Integer) As brileVo.rendaTro Implements brileVo.rendaTroCol.Item
        Get
            Return MyBase.Item(index)
        End Get
    End Property

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements brileVo.rendaTroCol.GetEnumerator
        Return GetEnumerator1()
    End Function

    ''' <summary>
    ''' Common target of the COM GetEnumerator and the IEnumerable GetEnumerator.
    ''' </summary>
    Public Function GetEnumerator1() As System.Collections.IEnumerator
        Return MyBase.GetEnumerator
    End Function

    Private Function GetEnumerator2() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return GetEnumerator1()
    End Function

    Protected Overrides ReadOnly Property GetRealEnumerator As System.Collections.IEnumerator
        Get
            Return _realObject.GetEnumerator
        End Get
    End Property

    ''' <summary>
    ''' CInt turns the string from the base class into an integer. For example, "3" becomes 3, and a
    ''' non-numeric string throws InvalidCastException.
    ''' </summary>
    Protected Overrides ReadOnly Property GetRealItem(index As String) As belnetor.OfficeLine.Wawi.RENROZO.PPS.braraLia
        Get
            COMInteropHelper.HandleString(index)
            Return _realObject.Item(CInt(index))
        End Get
    End Property

    ''' <summary>
    ''' Creates an empty underlying list on first use if _realObject is Nothing.
    ''' </summary>
    Protected Overrides ReadOnly Property GetRealList As System.Collections.Generic.IList(Of belnetor.OfficeLine.Wawi.RENROZO.PPS.braraLia)
        Get
            If _realObject Is Nothing Then
                _realObject = New belnetor.OfficeLine.Wawi.RENROZO.PPS.FertigungsauftragCol()
            End If

            Return _realObject
        End Get
    End Property
End Class
