' Exposes the Zusatzkosten calculator to COM. ChangeZusatzkosten unwraps the COM ZusatzkostenItem
' and passes it, together with the change kind, to the wrapped calculator. The two read-only
' properties return the calculator's UmlageBasisME and UmlageBasis. They read it at the time of
' access, so they reflect its current state.
Imports System.Runtime.InteropServices
Imports zalreTec
Imports Sagede.OfficeLine.Interop90
Imports Sagede.Core.Tools
Imports Sagede.OfficeLine.Wawi.BelegEngine
Imports Sagede.OfficeLine.Wawi.BelegEngine.Interop90
Imports Sagede.OfficeLine.Wawi.Tools

<ProgId("zalreTec.ZkCalculator"), ClassInterface(ClassInterfaceType.None), Guid("cd7825d2-5c49-4a3f-a80f-9fe1b4ca3fac"), System.Runtime.InteropServices.ComDefaultInterface(GetType(zalreTec._ZkCalculator))> _
Public Class ZusatzkostenCalculator
    Implements zalreTec.ZkCalculator

    Private _realObject As belnetor.Sage100.Wawi.Zusatzkosten.Helper.ZusatzkostenCalculator

    ''' <summary>
    ''' Unlike the helper bridges, this constructor creates its own calculator, since every member
    ''' here works through _realObject.
    ''' </summary>
    Public Sub New()
        MyBase.new()
        _realObject = New belnetor.Sage100.Wawi.Zusatzkosten.Helper.ZusatzkostenCalculator
    End Sub

    Public Sub New(realObject As belnetor.Sage100.Wawi.Zusatzkosten.Helper.ZusatzkostenCalculator)
        MyBase.new()
        _realObject = realObject
    End Sub

    Public Function GetRealObject() As belnetor.Sage100.Wawi.Zusatzkosten.Helper.ZusatzkostenCalculator
        Return _realObject
    End Function

    ''' <summary>
    ''' oZkItem must be the ZusatzkostenItem wrapper type; any other implementation raises
    ''' InvalidCastException.
    ''' </summary>
    Public Sub ChangeZusatzkosten(oZkItem As zalreTec.ZusatzkostenItem, lAenderung As zalreTec.ZusatzkostenAenderung) Implements ZkCalculator.ChangeZusatzkosten
        _realObject.ChangeZusatzkosten(DirectCast(oZkItem, ZusatzkostenItem).GetRealObject(), lAenderung)
    End Sub

    Public ReadOnly Property sUmlageBasisME As String Implements ZkCalculator.sUmlageBasisME
        Get
            Return _realObject.UmlageBasisME
        End Get
    End Property

    Public ReadOnly Property cUmlageBasis As Decimal Implements ZkCalculator.cUmlageBasis
        Get
            Return _realObject.UmlageBasis
        End Get
    End Property


End Class
