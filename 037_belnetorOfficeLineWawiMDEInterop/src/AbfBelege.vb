''' <summary>
''' COM wrapper of the ERP documents a release made: each read gives the host's AbfBeleg wrapper.
''' </summary>
Public Class AbfBelege
    Inherits Sagede.OfficeLine.Interop90.VBCollectionBase(Of Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBeleg, Sagede.OfficeLine.Wawi.BelegEngine.Beleg)
    Implements belteBex.AbfBelege

    ''' <summary>
    ''' The constructor stores the caller's list by reference, not a copy, so adding or removing
    ''' documents in that list later changes Count and what the indexer returns.
    ''' </summary>
    Private ReadOnly _realObject As List(Of Sagede.OfficeLine.Wawi.BelegEngine.Beleg)

    Public Sub New(ByVal realObject As List(Of Sagede.OfficeLine.Wawi.BelegEngine.Beleg))
        _realObject = realObject
    End Sub

    Public Function GetRealObject() As List(Of Sagede.OfficeLine.Wawi.BelegEngine.Beleg)
        Return _realObject
    End Function

    Protected Overrides ReadOnly Property GetRealList As IList(Of Sagede.OfficeLine.Wawi.BelegEngine.Beleg)
        Get
            Return _realObject
        End Get
    End Property

    Protected Overrides ReadOnly Property GetRealEnumerator As IEnumerator
        Get
            Return _realObject.GetEnumerator()
        End Get
    End Property

    ''' <summary>
    ''' Lookup by string key is unsupported, and any base-class path that reaches this property
    ''' throws NotSupportedException.
    ''' </summary>
    Protected Overrides ReadOnly Property GetRealItem(key As String) As Sagede.OfficeLine.Wawi.BelegEngine.Beleg
        Get
            Throw New NotSupportedException()
        End Get
    End Property

    ''' <summary>
    ''' Reads the stored list directly, so an empty list gives 0.
    ''' </summary>
    Public ReadOnly Property Count As Integer Implements belteBex.AbfBelege.Count
        Get
            Return _realObject.Count
        End Get
    End Property

    ''' <summary>
    ''' Passes the Object index unchanged to the base indexer, which reads the same list that
    ''' GetRealList returns.
    ''' </summary>
    Public ReadOnly Property oItem(index As Object) As OLAbfIBeleg90.AbfBeleg Implements belteBex.AbfBelege.Item
        Get
            Return MyBase.Item(index)
        End Get
    End Property

End Class
