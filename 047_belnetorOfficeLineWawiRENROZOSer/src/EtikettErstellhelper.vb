' Exposes a serial-label creation helper to COM by forwarding each call to a wrapped
' Seriennummern.EtikettErstellhelper. An instance gets that object either from the second
' constructor or from Initialize, which builds it from a Mandant, a production document ID and a
' subassembly flag. The expected order is Initialize (or the wrapping constructor), then
' optionally setting Menge or mitUnterbaugruppen, then Execute, then reading Errors,
' Rueckmeldungen, SeriennummernDestination or SgtinDestination. Object-valued properties convert
' the wrapped results into their interop counterparts on every read.
Imports Sagede.OfficeLine.Interop90
Imports Sagede.OfficeLine.Pps.Fertigungsauftrag.Interop90
Imports Sagede.OfficeLine.Wawi.LagerEngine.Interop90
Imports Sagede.OfficeLine.Wawi.LagerEngine

''' <summary>
''' Provides functionality to create serial labels (aka <see cref="Sagede.OfficeLine.Wawi.LagerEngine.Interop90.SeriennummernEintrag"/>) indirectly (e.g. based on a <c>Fertigungsauftrag</c>)
''' </summary>
<System.Runtime.InteropServices.ProgId("abaISerienNr90.EtikettErstellHelper"), _
System.Runtime.InteropServices.ComDefaultInterface(GetType(abaISerienNr90._EtikettErstellHelper)), _
System.Runtime.InteropServices.Guid("fce32235-550c-4902-bc33-63026c8746ae"), _
 System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
Public Class EtikettErstellhelper
    Implements abaISerienNr90.EtikettErstellHelper

#Region "Constructor"

    ''' <summary>
    ''' Leaves _realObject as Nothing so COM clients can create the object; Initialize must run
    ''' before Execute or any property, since each of them dereferences the field.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Wraps an existing object directly, so a caller using this constructor does not need
    ''' Initialize.
    ''' </summary>
    Public Sub New(ByVal realObject As Seriennummern.EtikettErstellhelper)
        MyBase.New()
        Me._realObject = realObject
    End Sub

#End Region

#Region "Properties and Methods"

    Public Function GetRealObject() As Seriennummern.EtikettErstellhelper
        Return Me._realObject
    End Function

    Private _realObject As Seriennummern.EtikettErstellhelper

    ''' <summary>
    ''' Replaces any previously wrapped object, including one passed to the constructor; the COM
    ''' Mandant is cast to the concrete interop class to reach its underlying object, so any other
    ''' implementation of the interface fails the cast.
    ''' </summary>
    Public Sub Initialize(ByVal man As OLSysIInterop90.Mandant, ByVal faBelID As Integer, ByVal mitUnterbaugruppen As Boolean) Implements abaISerienNr90._EtikettErstellHelper.Initialize
        Me._realObject = New Seriennummern.EtikettErstellhelper(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, faBelID, mitUnterbaugruppen)
    End Sub

    Public Sub Execute() Implements abaISerienNr90._EtikettErstellHelper.Execute
        Me._realObject.Execute()
    End Sub

    ''' <summary>
    ''' Each read builds a new interop ErrorCollection around the current errors, so two reads
    ''' return distinct COM objects over the same data.
    ''' </summary>
    Public ReadOnly Property Errors() As OLSysIInterop90.ErrorCollection Implements abaISerienNr90._EtikettErstellHelper.Errors
        Get
            Return New Sagede.OfficeLine.Interop90.ErrorCollection(Me._realObject.Errors)
        End Get
    End Property

    Public ReadOnly Property FaBeleg() As OLPpsIFa90.FaBeleg Implements abaISerienNr90._EtikettErstellHelper.FaBeleg
        Get
            Return New Sagede.OfficeLine.Pps.Fertigungsauftrag.Interop90.FaBeleg(Me._realObject.FaBeleg)
        End Get
    End Property

    ''' <summary>
    ''' Stored only in the wrapped object, so a value set here is what Execute sees if it is set
    ''' before that call.
    ''' </summary>
    Public Property Menge() As Decimal Implements abaISerienNr90._EtikettErstellHelper.Menge
        Get
            Return Me._realObject.Menge
        End Get
        Set(ByVal Value As Decimal)
            Me._realObject.Menge = Value
        End Set
    End Property

    Public ReadOnly Property MengeBasis() As Decimal Implements abaISerienNr90._EtikettErstellHelper.MengeBasis
        Get
            Return Me._realObject.MengeBasis
        End Get
    End Property

    ''' <summary>
    ''' Overrides the flag given to Initialize, because both reach the same wrapped object.
    ''' </summary>
    Public Property mitUnterbaugruppen() As Boolean Implements abaISerienNr90._EtikettErstellHelper.mitUnterbaugruppen
        Get
            Return Me._realObject.MitUnterbaugruppen
        End Get
        Set(ByVal Value As Boolean)
            Me._realObject.MitUnterbaugruppen = Value
        End Set
    End Property

    Public ReadOnly Property Rueckmeldungen() As abaISerienNr90.abaRueckmeldungenSn Implements abaISerienNr90._EtikettErstellHelper.Rueckmeldungen
        Get
            Return New abaRueckmeldungenSn(Me._realObject.Rueckmeldungen)
        End Get
    End Property

    Public ReadOnly Property SeriennummernDestination() As OLAbfILager90.SeriennummernEintraege Implements abaISerienNr90._EtikettErstellHelper.SeriennummernDestination
        Get
            Return New Sagede.OfficeLine.Wawi.LagerEngine.Interop90.SeriennummernEintragCollection(Me._realObject.SeriennummernDestination)
        End Get
    End Property

    ''' <summary>
    ''' Returned as a plain string with no interop conversion, unlike the other result properties.
    ''' </summary>
    Public ReadOnly Property SgtinDestination As String Implements abaISerienNr90._EtikettErstellHelper.SgtinDestination
        Get
            Return Me._realObject.SgtinDestination
        End Get
    End Property

#End Region

End Class
