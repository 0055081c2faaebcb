' Wraps a Zusatzkosten position-info entity for COM clients. Its properties hold a position key,
' two handles, a position string, an article number and a first description. They are read and
' written straight on the entity, with strings passed through COMInteropHelper.HandleString.
' Initialize instead unwraps a COM AbfBelegPosition to the BelegEngine interop class and hands its
' real object to the entity's own Initialize.
Imports System.Runtime.InteropServices
Imports zalreTec
Imports Sagede.OfficeLine.Interop90
Imports Sagede.Core.Tools
Imports Sagede.OfficeLine.Wawi.BelegEngine
Imports Sagede.OfficeLine.Wawi.BelegEngine.Interop90
Imports Sagede.OfficeLine.Wawi.Tools

''' <summary>
''' ProgId zalreTec.ZkPosInfo uses _ZkPosInfo as its default interface. Keep the Guid stable for
''' registered clients.
''' </summary>
<ProgId("zalreTec.ZkPosInfo"), ClassInterface(ClassInterfaceType.None), Guid("e48106b3-5af7-4fbd-8e2a-c56792943c53"), System.Runtime.InteropServices.ComDefaultInterface(GetType(zalreTec._ZkPosInfo))> _
Public Class ZusatzkostenPositionsInfo
    Implements zalreTec.ZkPosInfo

    Private _realObject As belnetor.Sage100.Wawi.Zusatzkosten.Entities.ZusatzkostenPositionsInfo

    ''' <summary>
    ''' The COM creation path builds an empty entity, so properties can be set with or without a
    ''' call to Initialize.
    ''' </summary>
    Public Sub New()
        MyBase.new()
        _realObject = New belnetor.Sage100.Wawi.Zusatzkosten.Entities.ZusatzkostenPositionsInfo
    End Sub

    Public Sub New(realObject As belnetor.Sage100.Wawi.Zusatzkosten.Entities.ZusatzkostenPositionsInfo)
        MyBase.new()
        _realObject = realObject
    End Sub

    Public Function GetRealObject() As belnetor.Sage100.Wawi.Zusatzkosten.Entities.ZusatzkostenPositionsInfo
        Return _realObject
    End Function

    Public Property sPosKey As String Implements ZkPosInfo.sPosKey
        Get
            Return _realObject.PosKey
        End Get
        Set(value As String)
            COMInteropHelper.HandleString(value)
            _realObject.PosKey = value
        End Set
    End Property

    ''' <summary>
    ''' lPosHandle and lPosHandleNew are separate Integers on the entity, and this wrapper keeps no
    ''' link between them.
    ''' </summary>
    Public Property lPosHandle As Integer Implements ZkPosInfo.lPosHandle
        Get
            Return _realObject.PosHandle
        End Get
        Set(value As Integer)
            _realObject.PosHandle = value
        End Set
    End Property

    Public Property lPosHandleNew As Integer Implements ZkPosInfo.lPosHandleNew
        Get
            Return _realObject.PosHandleNew
        End Get
        Set(value As Integer)
            _realObject.PosHandleNew = value
        End Set
    End Property

    Public Property sPosition As String Implements ZkPosInfo.sPosition
        Get
            Return _realObject.Position
        End Get
        Set(value As String)
            COMInteropHelper.HandleString(value)
            _realObject.Position = value
        End Set
    End Property

    Public Property sArtikelnummer As String Implements ZkPosInfo.sArtikelnummer
        Get
            Return _realObject.Artikelnummer
        End Get
        Set(value As String)
            COMInteropHelper.HandleString(value)
            _realObject.Artikelnummer = value
        End Set
    End Property

    Public Property sBezeichnung1 As String Implements ZkPosInfo.sBezeichnung1
        Get
            Return _realObject.Bezeichnung1
        End Get
        Set(value As String)
            COMInteropHelper.HandleString(value)
            _realObject.Bezeichnung1 = value
        End Set
    End Property

    ''' <summary>
    ''' A position that is not the BelegEngine AbfBelegPosition interop class fails the DirectCast
    ''' with InvalidCastException. Nothing fails at GetRealObject.
    ''' </summary>
    Public Sub Initialize(ByVal oPos As OLAbfIBeleg90.AbfBelegPosition) Implements ZkPosInfo.Initialize
        _realObject.Initialize(DirectCast(oPos, Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBelegPosition).GetRealObject)
    End Sub


End Class
