' COM wrapper of the serial number item (abaISerienNrErw90.SerienNrItem).
Namespace belnetor.OfficeLine.Erweiterungen.SerienNr.Interop

    ''' <summary>
    ''' ProgId and the fixed Guid are what COM clients register and create by.
    ''' ClassInterfaceType.None exposes only the implemented SerienNrItem interface.
    ''' </summary>
    <System.Runtime.InteropServices.ProgId("abaISerienNrErw90.SerienNrItem"),
     System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None),
     System.Runtime.InteropServices.Guid("6a1f3c2e-94b7-4d0a-8c55-3e7b9d2f1a64")>
    Public Class SeriennummernItem
        Implements abaISerienNrErw90.SerienNrItem

        ''' <summary>
        ''' All properties read and write through to this item, so changes land on the shared item
        ''' and mark it Dirty.
        ''' </summary>
        Private ReadOnly _realObject As Erweiterungen.Seriennummern.SeriennummernItem

        ''' <summary>
        ''' Parameterless constructor so COM can create the wrapper; it wraps a new, empty item.
        ''' </summary>
        Public Sub New()
            _realObject = New Erweiterungen.Seriennummern.SeriennummernItem()
        End Sub

        Public Sub New(realObject As Erweiterungen.Seriennummern.SeriennummernItem)
            _realObject = realObject
        End Sub

        ''' <summary>
        ''' Lets .NET code get back the very instance the wrapper writes to.
        ''' </summary>
        Public Function GetRealObject() As Erweiterungen.Seriennummern.SeriennummernItem
            Return _realObject
        End Function

        Public Property sArtikelnummer As String Implements abaISerienNrErw90.SerienNrItem.sArtikelnummer
            Get
                Return _realObject.Artikelnummer
            End Get
            Set(value As String)
                Sagede.Core.Tools.COMInteropHelper.HandleString(value)
                _realObject.Artikelnummer = value
            End Set
        End Property

        Public Property lAuspraegungID As Integer Implements abaISerienNrErw90.SerienNrItem.lAuspraegungID
            Get
                Return _realObject.AuspraegungID
            End Get
            Set(value As Integer)
                _realObject.AuspraegungID = value
            End Set
        End Property

        Public Property sSeriennummer As String Implements abaISerienNrErw90.SerienNrItem.sSeriennummer
            Get
                Return _realObject.Seriennummer
            End Get
            Set(value As String)
                Sagede.Core.Tools.COMInteropHelper.HandleString(value)
                _realObject.Seriennummer = value
            End Set
        End Property
    End Class

End Namespace

Namespace Global.abaISerienNrErw90

    ''' <summary>The own type library abaISerienNrErw90: the serial number item, as a plain .NET interface.</summary>
    Public Interface SerienNrItem
        ''' <summary>
        ''' Only article, variant and serial number are exposed to COM; the other item values stay
        ''' .NET-only.
        ''' </summary>
        Property sArtikelnummer As String
        Property lAuspraegungID As Integer
        Property sSeriennummer As String
    End Interface

End Namespace
