' Exposes to COM the lookup of target serial numbers for a production order position. It casts the
' interop Mandant and FaBelegPosition to their concrete classes, passes their underlying objects
' to a shared method on Seriennummern.SeriennummernDataProvider, and wraps the result in
' abaSollSeriennummern. The instance held in _realObject is not used by that lookup.
Imports Sagede.OfficeLine.Interop90
Imports Sagede.OfficeLine.Pps.Fertigungsauftrag.Interop90

''' <summary>
''' Wraps some functions from <c>Seriennummern.SeriennummernDataProvider</c>.
''' </summary>
<System.Runtime.InteropServices.ProgId("abaISerienNr90.SerienNrDataProvider"), _
System.Runtime.InteropServices.ComDefaultInterface(GetType(abaISerienNr90._SerienNrDataProvider)), _
System.Runtime.InteropServices.Guid("2314f9c8-8ef7-4135-951a-41fdf9bf062a"), _
 System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
Public Class SeriennummernDataProvider
    Implements abaISerienNr90.SerienNrDataProvider

#Region "Constructor"

    ''' <summary>
    ''' Creates its own provider so GetRealObject returns an object even for instances created
    ''' through COM.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me._realObject = New Seriennummern.SeriennummernDataProvider()
    End Sub

    Public Sub New(ByVal realObject As Seriennummern.SeriennummernDataProvider)
        MyBase.New()
        Me._realObject = realObject
    End Sub

#End Region

#Region "Properties and Methods"

    Public Function GetRealObject() As Seriennummern.SeriennummernDataProvider
        Return Me._realObject
    End Function

    Private _realObject As Seriennummern.SeriennummernDataProvider

    ''' <summary>
    ''' Both arguments must be the concrete interop classes or the casts fail; each call returns a
    ''' new wrapper around a freshly computed result.
    ''' </summary>
    Public Function GetSollSeriennummernFromFaBelegPosition(ByVal man As OLSysIInterop90.Mandant, ByVal faBelegPosition As OLPpsIFa90.FaBelegPosition) As abaISerienNr90.abaSollSerienNrn Implements abaISerienNr90.SerienNrDataProvider.GetSollSeriennummernFromFaBelegPosition
        Return New abaSollSeriennummern( _
            Seriennummern.SeriennummernDataProvider.GetSollSeriennummern(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject _
            , CType(faBelegPosition, Sagede.OfficeLine.Pps.Fertigungsauftrag.Interop90.FaBelegPosition).GetRealObject))
    End Function

#End Region

End Class
