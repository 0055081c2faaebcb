Imports System.Runtime.InteropServices

''' <summary>
''' COM wrapper of the split of one cost over the document lines; all state lives in the wrapped entity.
''' </summary>
<Guid("1fe4b48c-9007-4929-9f3d-d168a0d713ba")>
<ProgId("zalreTec.ZusatzkostenSplit")>
<ComDefaultInterface(GetType(zalreTec._ZusatzkostenSplit))>
<ClassInterface(ClassInterfaceType.None)>
Public Class ZusatzkostenSplit
    Implements zalreTec.ZusatzkostenSplit

    ''' <summary>
    ''' Wrapped split; with only a constructor that takes an existing entity, COM clients cannot
    ''' create a split by ProgId and only get ones handed out to them.
    ''' </summary>
    Private _realObject As Entities.ZusatzkostenSplit

    Public Sub New(ByVal realObject As Entities.ZusatzkostenSplit)
        Me._realObject = realObject
    End Sub

    Public Function GetRealObject() As Entities.ZusatzkostenSplit
        Return Me._realObject
    End Function

    Public ReadOnly Property Count As Integer Implements zalreTec.ZusatzkostenSplit.Count
        Get
            Return Me._realObject.Count
        End Get
    End Property

    ''' <summary>
    ''' The total is read from the entity, not summed here from the per-line amounts of cBetrag.
    ''' </summary>
    Public ReadOnly Property cSumme As Decimal Implements zalreTec.ZusatzkostenSplit.cSumme
        Get
            Return Me._realObject.Summe
        End Get
    End Property

    ''' <summary>
    ''' Returns the share for one document line id, taken unchanged from GetBetrag.
    ''' </summary>
    Public Function cBetrag(lBelPosID As Integer) As Decimal Implements zalreTec.ZusatzkostenSplit.cBetrag
        Return Me._realObject.GetBetrag(lBelPosID)
    End Function

End Class
