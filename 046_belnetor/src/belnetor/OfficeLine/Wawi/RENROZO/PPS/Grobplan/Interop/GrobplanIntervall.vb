' Wraps one planning interval, a date plus an interval duration, for COM clients; every property
' and string method reads from or delegates to the wrapped object. COM clients create it through
' the parameterless constructor and then call Initialize, which swaps in a newly built interval.
' .NET code instead wraps an existing interval through the second constructor.
Imports System.Runtime.InteropServices
Imports selveZo

Namespace belnetor.OfficeLine.Wawi.RENROZO.PPS.Grobplan.Interop
    <ProgId("selveZo.GrobplanIntervall")>
    <ComDefaultInterface(GetType(_GrobplanIntervall))>
    <Guid("d14a56e3-e0fa-4647-b1c6-102fd6d9053c")>
    <ClassInterface(ClassInterfaceType.None)>
    Public Class GrobplanIntervall
        Implements selveZo.GrobplanIntervall

        ''' <summary>
        ''' Initialize replaces this object rather than changing it. Anything that already took the
        ''' previous object through GetRealObject, such as a collection it was added to, is not
        ''' affected by the replacement.
        ''' </summary>
        Private _realObject As Grobplan.GrobplanIntervall

        Public Sub New()
            _realObject = New Grobplan.GrobplanIntervall
        End Sub

        Public Sub New(realObject As Grobplan.GrobplanIntervall)
            _realObject = realObject
        End Sub

        Public Function GetRealObject() As Grobplan.GrobplanIntervall
            Return _realObject
        End Function

#Region "_GrobplanIntervall Member"
        Sub Initialize(intervall As Date, intervallDauer As GrobplanIntervallDauer) Implements _GrobplanIntervall.Initialize
            _realObject = New Grobplan.GrobplanIntervall(intervall, intervallDauer)
        End Sub

        ReadOnly Property Kalenderwoche As Integer Implements _GrobplanIntervall.Kalenderwoche
            Get
                Return _realObject.Kalenderwoche
            End Get
        End Property

        ReadOnly Property intervall As Date Implements _GrobplanIntervall.intervall
            Get
                Return _realObject.Intervall
            End Get
        End Property

        ReadOnly Property intervallDauer As GrobplanIntervallDauer Implements _GrobplanIntervall.intervallDauer
            Get
                Return _realObject.IntervallDauer
            End Get
        End Property

        ''' <summary>
        ''' Both string methods only pass the invariant-culture flag through; the formatting itself
        ''' comes entirely from the wrapped interval.
        ''' </summary>
        Function IntervallToString(useInvariantCulture As Boolean) As String Implements _GrobplanIntervall.IntervallToString
            Return _realObject.IntervallToString(useInvariantCulture)
        End Function

        Function ToString(useInvariantCulture As Boolean) As String Implements _GrobplanIntervall.ToString
            Return _realObject.ToString(useInvariantCulture)
        End Function

#End Region
    End Class
End Namespace
