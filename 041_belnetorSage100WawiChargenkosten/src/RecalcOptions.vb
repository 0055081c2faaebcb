' COM-visible options object that a client fills property by property and passes to
' IChargenKostenMgr.RecalcKostenPps, which unwraps it through GetRealObject. Each property
' forwards to a Helper.RecalcOptions instance. That instance holds the range bounds as nullable
' values, while COM sees plain Date, Integer and Short values. An unset bound therefore reads back
' as the type's default. Date setters store only values that pass DateTimeHelper.IsValidDate and
' clear the bound otherwise. Numeric setters always store what they receive.
Imports System.Runtime.InteropServices
Imports abaIChargenKostenA90
Imports Sagede.Core.Tools

<ProgId("abaIChargenKostenA90.RecalcOptions")>
<ComDefaultInterface(GetType(_RecalcOptions))>
<Guid("7abf4ea3-0309-4bce-b5be-a1a8116520eb")>
<ClassInterface(ClassInterfaceType.None)>
Public Class [RecalcOptions]
    Implements _RecalcOptions

    ''' <summary>
    ''' The parameterless constructor creates a fresh options instance, so a COM client starts with
    ''' every option at the helper's defaults.
    ''' </summary>
    Private _realobject As Helper.RecalcOptions

    Public Sub New()
        _realobject = New Helper.RecalcOptions()
    End Sub

    Public Sub New(ByVal realObject As Helper.RecalcOptions)
        _realobject = realObject
    End Sub

    Public ReadOnly Property GetRealObject As Helper.RecalcOptions
        Get
            Return _realobject
        End Get
    End Property

    Public Property NurChargenMitBestand As Boolean Implements _RecalcOptions.NurChargenMitBestand
        Get
            Return _realobject.NurChargenMitBestand
        End Get
        Set
            _realobject.NurChargenMitBestand = Value
        End Set
    End Property

    Public Property RecalcChargenkostenEinkauf As Boolean Implements _RecalcOptions.RecalcChargenkostenEinkauf
        Get
            Return _realobject.RecalcChargenkostenEinkauf
        End Get
        Set
            _realobject.RecalcChargenkostenEinkauf = Value
        End Set
    End Property

    Public Property BelegdatumVon As Date Implements _RecalcOptions.BelegdatumVon
        Get
            ' GetValueOrDefault turns an unset bound into the default Date (#1/1/0001#), so COM
            ' cannot tell unset apart from that date.
            Return _realobject.BelegdatumVon.GetValueOrDefault
        End Get
        Set
            ' A value that fails IsValidDate clears the bound to Nothing rather than keeping an
            ' earlier valid value; reading it back then gives the default Date.
            If DateTimeHelper.IsValidDate(value) Then
                _realobject.BelegdatumVon = value
            Else
                _realobject.BelegdatumVon = Nothing
            End If
        End Set
    End Property

    Public Property BelegdatumBis As Date Implements _RecalcOptions.BelegdatumBis
        Get
            Return _realobject.BelegdatumBis.GetValueOrDefault
        End Get
        Set
            If DateTimeHelper.IsValidDate(value) Then
                _realobject.BelegdatumBis = value
            Else
                _realobject.BelegdatumBis = Nothing
            End If
        End Set
    End Property

    Public Property BelegnummerVon As Integer Implements _RecalcOptions.BelegnummerVon
        Get
            ' An unset bound reads as 0.
            Return _realobject.BelegnummerVon.GetValueOrDefault
        End Get
        Set
            ' The Integer converts to a non-empty nullable value, so writing 0 stores 0 rather
            ' than clearing the bound; from COM, both cases read back as 0.
            _realobject.BelegnummerVon = value
        End Set
    End Property

    Public Property BelegnummerBis As Integer Implements _RecalcOptions.BelegnummerBis
        Get
            Return _realobject.BelegnummerBis.GetValueOrDefault
        End Get
        Set
            _realobject.BelegnummerBis = value
        End Set
    End Property

    Public Property BelegjahrVon As Short Implements _RecalcOptions.BelegjahrVon
        Get
            ' The Short year bounds follow the same pattern: unset reads as 0, and every write
            ' stores a value.
            Return _realobject.BelegjahrVon.GetValueOrDefault
        End Get
        Set
            _realobject.BelegjahrVon = value
        End Set
    End Property

    Public Property BelegjahrBis As Short Implements _RecalcOptions.BelegjahrBis
        Get
            Return _realobject.BelegjahrBis.GetValueOrDefault
        End Get
        Set
            _realobject.BelegjahrBis = value
        End Set
    End Property

    Public Property BelegartKennzeichen As String Implements _RecalcOptions.BelegartKennzeichen
        Get
            Return _realobject.BelegartKennzeichen
        End Get
        Set
            ' The string passes through HandleString before it is stored, in the same way as the
            ' string arguments in IChargenKostenMgr.
            COMInteropHelper.HandleString(Value)
            _realobject.BelegartKennzeichen = Value
        End Set
    End Property

    Public Property RecalcChargenkostenPps As Boolean Implements _RecalcOptions.RecalcChargenkostenPps
        Get
            Return _realobject.RecalcChargenkostenPps
        End Get
        Set
            _realobject.RecalcChargenkostenPps = Value
        End Set
    End Property

    Public Property NichtBeendeteFertigungsauftraege As Boolean Implements _RecalcOptions.NichtBeendeteFertigungsauftraege
        Get
            Return _realobject.NichtBeendeteFertigungsauftraege
        End Get
        Set
            _realobject.NichtBeendeteFertigungsauftraege = Value
        End Set
    End Property

    Public Property FertigungsauftragVon As Integer Implements _RecalcOptions.FertigungsauftragVon
        Get
            ' The production-order bounds behave like BelegnummerVon: unset reads as 0, and
            ' writing 0 stores a value.
            Return _realobject.FertigungsauftragVon.GetValueOrDefault
        End Get
        Set
            _realobject.FertigungsauftragVon = value
        End Set
    End Property

    Public Property FertigungsauftragBis As Integer Implements _RecalcOptions.FertigungsauftragBis
        Get
            Return _realobject.FertigungsauftragBis.GetValueOrDefault
        End Get
        Set
            _realobject.FertigungsauftragBis = value
        End Set
    End Property

    Public Property BeendetDatumVon As Date Implements _RecalcOptions.BeendetDatumVon
        Get
            ' Same handling as BelegdatumVon: unset reads as the default Date.
            Return _realobject.BeendetDatumVon.GetValueOrDefault
        End Get
        Set
            ' Invalid dates clear the bound instead of being stored, exactly as for the Belegdatum
            ' range.
            If DateTimeHelper.IsValidDate(value) Then
                _realobject.BeendetDatumVon = value
            Else
                _realobject.BeendetDatumVon = Nothing
            End If
        End Set
    End Property

    Public Property BeendetDatumBis As Date Implements _RecalcOptions.BeendetDatumBis
        Get
            Return _realobject.BeendetDatumBis.GetValueOrDefault
        End Get
        Set
            If DateTimeHelper.IsValidDate(value) Then
                _realobject.BeendetDatumBis = value
            Else
                _realobject.BeendetDatumBis = Nothing
            End If
        End Set
    End Property

End Class
