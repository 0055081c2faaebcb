' Gives COM clients a single lookup: for a Mandant and a Versandart string, it returns the result
' of ZusatzkostenDivData.LookupVersandartVersender. The Versandart text goes through HandleString
' before the lookup.
Imports System
Imports CoreITools = Sagede.Core.Tools
Imports NSDataAcss = belnetor.Sage100.Wawi.Zusatzkosten.DataAccess
Imports System.Runtime.InteropServices


<ClassInterface(ClassInterfaceType.None), Guid("335a1858-847e-497f-86c8-3fd4be0effa9"), ProgId("zalreTec.ZusatzkostenDivDataP"), ComDefaultInterface(GetType(zalreTec._ZusatzkostenDivDataP))> _
Public Class ZusatzkostenDivDataprovider
    Implements zalreTec.ZusatzkostenDivDataP


#Region "Fields"

    Private _realObject As NSDataAcss.ZusatzkostenDivData

#End Region


#Region "Constructor"

    Public Sub New()

    End Sub

    Public Sub New(ByVal realObject As NSDataAcss.ZusatzkostenDivData)
        _realObject = realObject
    End Sub

#End Region


#Region "Public properties"

    Public Function GetRealObject() As NSDataAcss.ZusatzkostenDivData
        Return _realObject
    End Function

#End Region


#Region "zalreTec.ZusatzkostenDivDataP Member"

    Public Function LookupVersandartVersender(ByVal man As OLSysIInterop90.Mandant, ByVal versandart As String) As String Implements zalreTec.ZusatzkostenDivDataP.LookupVersandartVersender
        CoreITools.COMInteropHelper.HandleString(versandart)
        ' The Mandant must be a Sagede.OfficeLine.Interop90.Mandant. The call goes to a shared
        ' member, not to an instance of the data class.
        Return NSDataAcss.ZusatzkostenDivData.LookupVersandartVersender(DirectCast(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, versandart)
    End Function

#End Region

End Class
