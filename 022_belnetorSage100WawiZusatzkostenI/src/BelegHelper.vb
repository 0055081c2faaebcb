Imports System.Runtime.InteropServices

''' <summary>
''' COM wrapper of the document calculator (goods value, costs and landed unit prices of the lines).
''' </summary>
<Guid("9593a3ce-cdd4-4418-92fa-7494efd05a90")>
<ProgId("zalreTec.ZkBelegCalculator")>
<ComDefaultInterface(GetType(zalreTec._ZkBelegCalculator))>
<ClassInterface(ClassInterfaceType.None)>
Public Class BelegHelper
    Implements zalreTec.ZkBelegCalculator

    ''' <summary>
    ''' The wrapped calculator, assigned only in the constructor; each COM member below reads it at
    ''' call time, so the values follow the calculator's current state.
    ''' </summary>
    Private _realObject As Helper.BelegCalculator

    Public Sub New(ByVal realObject As Helper.BelegCalculator)
        Me._realObject = realObject
    End Sub

    ''' <summary>
    ''' Returns the wrapped calculator to .NET code; COM clients see only the members of
    ''' _ZkBelegCalculator, which ComDefaultInterface names.
    ''' </summary>
    Public Function GetRealObject() As Helper.BelegCalculator
        Return Me._realObject
    End Function

    Public ReadOnly Property cWarenwert As Decimal Implements zalreTec.ZkBelegCalculator.cWarenwert
        Get
            Return Me._realObject.Warenwert
        End Get
    End Property

    Public ReadOnly Property cSummeZusatzkosten As Decimal Implements zalreTec.ZkBelegCalculator.cSummeZusatzkosten
        Get
            Return Me._realObject.SummeZusatzkosten
        End Get
    End Property

    ''' <summary>
    ''' The line id goes to GetEinstandspreis unchanged, so an id that is not a line of the document
    ''' is handled there.
    ''' </summary>
    Public Function cEinstandspreis(lBelPosID As Integer) As Decimal Implements zalreTec.ZkBelegCalculator.cEinstandspreis
        Return Me._realObject.GetEinstandspreis(lBelPosID)
    End Function

End Class
