' Exposes a PaletteDruck print job to COM clients as a thin wrapper. Every property and ToString
' reads from the object held in _realObject, and one property writes to it. The wrapper adds no
' caching or conversion of its own. A .NET caller builds the wrapper around an existing
' PaletteDruck and hands it out. COM clients then read job settings such as printer, report, label
' count and job IDs, and may set the printed flag.
Imports Sagede.Core.Tools

''' <summary>
''' COM clients register against this ProgId and Guid, so changing either breaks existing clients.
''' Only the members of lorroNix.abaPaletteDruck are exposed to COM.
''' </summary>
<Runtime.InteropServices.ProgId("lorroNix.abaPaletteDruck")> _
<Runtime.InteropServices.ComDefaultInterface(GetType(lorroNix._abaPaletteDruck))> _
<Runtime.InteropServices.Guid("b1672dcf-38ca-466e-81cf-4384e21cba5a")> _
<Runtime.InteropServices.ClassInterface(Runtime.InteropServices.ClassInterfaceType.None)> _
Public Class abaPaletteDruck
    Implements lorroNix.abaPaletteDruck

    ''' <summary>
    ''' Only the second constructor assigns this, and nothing else in the class changes it
    ''' afterwards.
    ''' </summary>
    Private _realObject As PaletteDruck

    ''' <summary>
    ''' COM activation needs a public parameterless constructor. This one leaves _realObject as
    ''' Nothing, and no member here sets it later, so every member depends on the other constructor
    ''' having been used.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(ByVal realObject As PaletteDruck)
        _realObject = realObject
    End Sub

    ''' <summary>
    ''' This has no Implements clause, so it is not on the COM interface and only .NET code can
    ''' unwrap the print job this way.
    ''' </summary>
    Public Function GetRealObject() As PaletteDruck
        Return _realObject
    End Function

    Public ReadOnly Property sVersandeinheit() As String Implements lorroNix.abaPaletteDruck.sVersandeinheit
        Get
            Return _realObject.Versandeinheit
        End Get
    End Property

    Public ReadOnly Property nBelegjahr() As Short Implements lorroNix.abaPaletteDruck.nBelegjahr
        Get
            Return _realObject.Belegjahr
        End Get
    End Property

    Public ReadOnly Property bDruckMitVorschau() As Boolean Implements lorroNix.abaPaletteDruck.bDruckMitVorschau
        Get
            Return _realObject.DruckMitVorschau
        End Get
    End Property

    Public ReadOnly Property bIstMischpalette() As Boolean Implements lorroNix.abaPaletteDruck.bIstMischpalette
        Get
            Return _realObject.IstMischpalette
        End Get
    End Property

    Public ReadOnly Property lDruckJobID() As Integer Implements lorroNix.abaPaletteDruck.lDruckJobID
        Get
            Return _realObject.DruckJobID
        End Get
    End Property

    Public ReadOnly Property lErfassungsart() As OLAbfITool90.AbfErfassungsart Implements lorroNix.abaPaletteDruck.lErfassungsart
        Get
            Return _realObject.Erfassungsart
        End Get
    End Property


    Public ReadOnly Property nAnzahlEtiketten() As Short Implements lorroNix.abaPaletteDruck.nAnzahlEtiketten
        Get
            Return _realObject.AnzahlEtiketten
        End Get
    End Property
    Public ReadOnly Property sBericht() As String Implements lorroNix.abaPaletteDruck.sBericht
        Get
            Return _realObject.Bericht
        End Get
    End Property

    Public ReadOnly Property sDrucker() As String Implements lorroNix.abaPaletteDruck.sDrucker
        Get
            Return _realObject.Drucker
        End Get
    End Property

    ''' <summary>
    ''' It is declared Overloads rather than Overrides, so it takes no part in virtual dispatch. A
    ''' call through an Object-typed reference still reaches Object.ToString, and only calls through
    ''' this class or the COM interface reach the wrapped job's text.
    ''' </summary>
    Public Overloads Function ToString() As String Implements lorroNix.abaPaletteDruck.ToString
        Return _realObject.ToString
    End Function


    ''' <summary>
    ''' This is the only writable member, so a COM client's change to the printed flag goes straight
    ''' to the wrapped job.
    ''' </summary>
    Public Property bIstGedruckt() As Boolean Implements lorroNix.abaPaletteDruck.bIstGedruckt
        Get
            Return _realObject.IstGedruckt
        End Get
        Set(ByVal value As Boolean)
            _realObject.IstGedruckt = value
        End Set
    End Property

    Public ReadOnly Property lDruckJobIDsubID() As Integer Implements lorroNix.abaPaletteDruck.lDruckJobIDsubID
        Get
            Return _realObject.DruckJobIDSubID
        End Get
    End Property
End Class
