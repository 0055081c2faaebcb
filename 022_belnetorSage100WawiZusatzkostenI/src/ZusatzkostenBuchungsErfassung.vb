' Exposes a booking-capture helper to COM clients by wrapping one
' NSHlp.ZusatzkostenBuchungsErfassung. Initialize takes the Tan handle, the two accounts, the
' amount, the date and the memo, and unwraps both Interop90 Konto objects before passing
' everything on. After that, the date, the amount and the memo can still be changed through
' properties, while hTan and both accounts stay read-only. The account getters build a new Konto
' wrapper on each read.
Imports System
Imports CoreITools = Sagede.Core.Tools
Imports OLInt = Sagede.OfficeLine.Interop90
Imports NSHlp = belnetor.Sage100.Wawi.Zusatzkosten.Helper
Imports System.Runtime.InteropServices


''' <summary>
''' ClassInterfaceType.None leaves _abaZkBuchungsErfassg as the default COM interface under the
''' fixed Guid and ProgId.
''' </summary>
<ClassInterface(ClassInterfaceType.None), Guid("5ce3c4f0-4565-4f5e-9f7b-7340e23ab340"), ProgId("zalreTec.abaZkBuchungsErfassg"), ComDefaultInterface(GetType(zalreTec._abaZkBuchungsErfassg))> _
Public Class ZusatzkostenBuchungsErfassung
    Implements zalreTec.abaZkBuchungsErfassg

#Region "Fields"

    Private _realObject As NSHlp.ZusatzkostenBuchungsErfassung

#End Region


#Region "Constructor"

    ''' <summary>
    ''' COM creation goes through this constructor, which gives the wrapper its own helper object.
    ''' </summary>
    Public Sub New()
        _realObject = New NSHlp.ZusatzkostenBuchungsErfassung()
    End Sub


    Public Sub New(ByVal realObject As NSHlp.ZusatzkostenBuchungsErfassung)
        _realObject = realObject
    End Sub

#End Region


#Region "Public properties"

    Public Function GetRealObject() As NSHlp.ZusatzkostenBuchungsErfassung
        Return _realObject
    End Function

#End Region


#Region "zalreTec.abaZkBuchungsErfassg Member"

    Public Sub Initialize(ByVal hTan As Integer, ByVal oKontoSoll As OLSysIInterop90.Konto, ByVal oKontoHaben As OLSysIInterop90.Konto, ByVal cBuchungsbetragEw As Decimal, ByVal dtBuchungsdatum As Date, ByVal sBuchungsmemo As String) Implements zalreTec.abaZkBuchungsErfassg.Initialize
        CoreITools.COMInteropHelper.HandleString(sBuchungsmemo)
        ' Both accounts must be Sagede.OfficeLine.Interop90.Konto instances; passing Nothing for
        ' either fails at GetRealObject before the helper is reached, and a foreign Konto
        ' implementation raises InvalidCastException.
        Me._realObject.Initialize(hTan, DirectCast(oKontoSoll, OLInt.Konto).GetRealObject, DirectCast(oKontoHaben, OLInt.Konto).GetRealObject, cBuchungsbetragEw, dtBuchungsdatum, sBuchungsmemo)
    End Sub

    Public Sub Dispose() Implements zalreTec.abaZkBuchungsErfassg.Dispose
        Me._realObject.Dispose()
    End Sub

    ''' <summary>
    ''' hTan has no setter, so COM clients can supply it only through Initialize.
    ''' </summary>
    Public ReadOnly Property hTan As Integer Implements zalreTec.abaZkBuchungsErfassg.hTan
        Get
            Return Me._realObject.Tan
        End Get
    End Property

    Public ReadOnly Property oKontoSoll As OLSysIInterop90.Konto Implements zalreTec.abaZkBuchungsErfassg.oKontoSoll
        Get
            ' Every read wraps the helper's account in a fresh OLInt.Konto, so two reads return
            ' different COM objects around the same account.
            Return New OLInt.Konto(Me._realObject.KontoSoll)
        End Get
    End Property

    Public ReadOnly Property oKontoHaben As OLSysIInterop90.Konto Implements zalreTec.abaZkBuchungsErfassg.oKontoHaben
        Get
            Return New OLInt.Konto(Me._realObject.KontoHaben)
        End Get
    End Property

    ''' <summary>
    ''' Date, amount and memo stay writable after Initialize, unlike hTan and both accounts.
    ''' </summary>
    Public Property dtBuchungsdatum As Date Implements zalreTec.abaZkBuchungsErfassg.dtBuchungsdatum
        Get
            Return Me._realObject.Buchungsdatum
        End Get
        Set(ByVal Value As Date)
            Me._realObject.Buchungsdatum = Value
        End Set
    End Property

    Public Property cBuchungsbetragEw As Decimal Implements zalreTec.abaZkBuchungsErfassg.cBuchungsbetragEw
        Get
            Return Me._realObject.BuchungsbetragEw
        End Get
        Set(ByVal Value As Decimal)
            Me._realObject.BuchungsbetragEw = Value
        End Set
    End Property

    Public Property sBuchungsmemo As String Implements zalreTec.abaZkBuchungsErfassg.sBuchungsmemo
        Get
            Return Me._realObject.Buchungsmemo
        End Get
        Set(ByVal Value As String)
            CoreITools.COMInteropHelper.HandleString(Value)
            Me._realObject.Buchungsmemo = Value
        End Set
    End Property

#End Region

End Class
