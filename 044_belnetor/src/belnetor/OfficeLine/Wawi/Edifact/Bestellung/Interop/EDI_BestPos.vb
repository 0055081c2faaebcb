' Exposes a .NET EDI_BestPos object to COM under the ProgId selviMex.EDI_BestPos and forwards
' every property and Clear to the wrapped instance. Most members pass values straight through
' under the same name and type. A few COM names map to differently named members on the real
' object, so the COM interface and the .NET class can be renamed independently only by editing
' these mappings. EDI_BestPosCol depends on this class: it unwraps instances through GetRealObject
' when adding, and it creates new instances around stored objects when a COM client reads Item.
Imports belnetor.OfficeLine.Wawi.Edifact.Bestellung

Namespace belnetor.OfficeLine.Wawi.Edifact.Bestellung.Interop

    ''' <summary>
    ''' The Guid, the ProgId and the default interface fix the COM identity of the class.
    ''' ClassInterfaceType.None leaves selviMex._EDI_BestPos as the only interface COM sees by
    ''' default.
    ''' </summary>
    <System.Runtime.InteropServices.ProgId("selviMex.EDI_BestPos")> _
    <System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
     <System.Runtime.InteropServices.ComDefaultInterface(GetType(selviMex._EDI_BestPos))> _
    <System.Runtime.InteropServices.Guid("2d11d05d-1423-4c6a-accd-ad81690b13e9")> _
    Public Class EDI_BestPos
        Implements selviMex.EDI_BestPos

        ''' <summary>
        ''' The single backing object for all members; it is assigned once per constructor and never
        ''' replaced.
        ''' </summary>
        Private _realObject As belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_BestPos

        ''' <summary>
        ''' EDI_BestPosCol.Item uses this constructor to hand out stored positions. A Nothing
        ''' argument is kept and makes every later member call throw.
        ''' </summary>
        Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_BestPos)
            _realObject = realObject
        End Sub

        ''' <summary>
        ''' COM creation uses this constructor, which builds a fresh underlying object with whatever
        ''' defaults that class sets.
        ''' </summary>
        Public Sub New()
            _realObject = New belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_BestPos()
        End Sub

        ''' <summary>
        ''' EDI_BestPosCol.Add calls this to store the real object rather than the wrapper, so
        ''' anything passed to Add must be an instance of this class.
        ''' </summary>
        Public Function GetRealObject() As belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_BestPos
            Return _realObject
        End Function

        ''' <summary>
        ''' Clearing is done entirely by the real object; the wrapper holds no cached values that
        ''' would need resetting.
        ''' </summary>
        Public Sub Clear() Implements selviMex.EDI_BestPos.Clear
            _realObject.Clear()
        End Sub


        Public Property BE_EAN() As String Implements selviMex.EDI_BestPos.BE_EAN
            Get
                Return _realObject.BE_EAN
            End Get
            Set(ByVal value As String)
                _realObject.BE_EAN = value
            End Set
        End Property

        ''' <summary>
        ''' Integer on both sides, so values pass through with no conversion.
        ''' </summary>
        Public Property BE_AuspraegungID() As Integer Implements selviMex.EDI_BestPos.BE_AuspraegungID
            Get
                Return _realObject.BE_AuspraegungID
            End Get
            Set(ByVal value As Integer)
                _realObject.BE_AuspraegungID = value
            End Set
        End Property

        Public Property BE_ArtikelnrLieferant() As String Implements selviMex.EDI_BestPos.BE_ArtikelnrLieferant
            Get
                Return _realObject.BE_ArtikelnrLieferant
            End Get
            Set(ByVal value As String)
                _realObject.BE_ArtikelnrLieferant = value
            End Set
        End Property

        Public Property BE_Artikelbezeichnung1() As String Implements selviMex.EDI_BestPos.BE_Artikelbezeichnung1
            Get
                Return _realObject.BE_Artikelbezeichnung1
            End Get
            Set(ByVal value As String)
                _realObject.BE_Artikelbezeichnung1 = value
            End Set
        End Property

        Public Property BE_Artikelbezeichnung2() As String Implements selviMex.EDI_BestPos.BE_Artikelbezeichnung2
            Get
                Return _realObject.BE_Artikelbezeichnung2
            End Get
            Set(ByVal value As String)
                _realObject.BE_Artikelbezeichnung2 = value
            End Set
        End Property

        Public Property BE_Mengeneinheit() As String Implements selviMex.EDI_BestPos.BE_Mengeneinheit
            Get
                Return _realObject.BE_Mengeneinheit
            End Get
            Set(ByVal value As String)
                _realObject.BE_Mengeneinheit = value
            End Set
        End Property

        ''' <summary>
        ''' A 16-bit Short on the COM interface; the wrapper adds no range check or mapping.
        ''' </summary>
        Public Property BE_Mengenart() As Short Implements selviMex.EDI_BestPos.BE_Mengenart
            Get
                Return _realObject.BE_Mengenart
            End Get
            Set(ByVal value As Short)
                _realObject.BE_Mengenart = value
            End Set
        End Property

        ''' <summary>
        ''' Double on both sides; the wrapper does no rounding.
        ''' </summary>
        Public Property BE_Menge() As Double Implements selviMex.EDI_BestPos.BE_Menge
            Get
                Return _realObject.BE_Menge
            End Get
            Set(ByVal value As Double)
                _realObject.BE_Menge = value
            End Set
        End Property

        Public Property BE_Preiseinheit() As String Implements selviMex.EDI_BestPos.BE_Preiseinheit
            Get
                Return _realObject.BE_Preiseinheit
            End Get
            Set(ByVal value As String)
                _realObject.BE_Preiseinheit = value
            End Set
        End Property

        Public Property BE_Preisbasis() As String Implements selviMex.EDI_BestPos.BE_Preisbasis
            Get
                Return _realObject.BE_Preisbasis
            End Get
            Set(ByVal value As String)
                _realObject.BE_Preisbasis = value
            End Set
        End Property

        Public Property BE_Verpackung() As String Implements selviMex.EDI_BestPos.BE_Verpackung
            Get
                Return _realObject.BE_Verpackung
            End Get
            Set(ByVal value As String)
                _realObject.BE_Verpackung = value
            End Set
        End Property

        Public Property BE_Aktionsvariante() As String Implements selviMex.EDI_BestPos.BE_Aktionsvariante
            Get
                Return _realObject.BE_Aktionsvariante
            End Get
            Set(ByVal value As String)
                _realObject.BE_Aktionsvariante = value
            End Set
        End Property

        ''' <summary>
        ''' Typed String, so whatever text COM sends is stored without date parsing or format checks
        ''' in this wrapper.
        ''' </summary>
        Public Property BE_LiefDatArtikel() As String Implements selviMex.EDI_BestPos.BE_LiefDatArtikel
            Get
                Return _realObject.BE_LiefDatArtikel
            End Get
            Set(ByVal value As String)
                _realObject.BE_LiefDatArtikel = value
            End Set
        End Property

        Public Property BE_Memo() As String Implements selviMex.EDI_BestPos.BE_Memo
            Get
                Return _realObject.BE_Memo
            End Get
            Set(ByVal value As String)
                _realObject.BE_Memo = value
            End Set
        End Property

        ''' <summary>
        ''' The COM name BE_PosNr reads and writes BE_PosNummer on the real object. Renaming either
        ''' side requires updating this mapping.
        ''' </summary>
        Public Property BE_PosNr() As String Implements selviMex.EDI_BestPos.BE_PosNr
            Get
                Return _realObject.BE_PosNummer
            End Get
            Set(ByVal value As String)
                _realObject.BE_PosNummer = value
            End Set
        End Property

        Public Property BE_UPosAnzeiger() As Short Implements selviMex.EDI_BestPos.BE_UPosAnzeiger
            Get
                Return _realObject.BE_UPosAnzeiger
            End Get
            Set(ByVal value As Short)
                _realObject.BE_UPosAnzeiger = value
            End Set
        End Property

        ''' <summary>
        ''' BE_UPosNr is backed by BE_UPosNummer on the real object, as a Short.
        ''' </summary>
        Public Property BE_UPosNr() As Short Implements selviMex.EDI_BestPos.BE_UPosNr
            Get
                Return _realObject.BE_UPosNummer
            End Get
            Set(ByVal value As Short)
                _realObject.BE_UPosNummer = value
            End Set
        End Property

        Public Property BE_UPC() As String Implements selviMex.EDI_BestPos.BE_UPC
            Get
                Return _realObject.BE_UPC
            End Get
            Set(ByVal value As String)
                _realObject.BE_UPC = value
            End Set
        End Property

        ''' <summary>
        ''' BE_ISBNNr is backed by BE_ISBNNummer on the real object.
        ''' </summary>
        Public Property BE_ISBNNr() As String Implements selviMex.EDI_BestPos.BE_ISBNNr
            Get
                Return _realObject.BE_ISBNNummer
            End Get
            Set(ByVal value As String)
                _realObject.BE_ISBNNummer = value
            End Set
        End Property

        Public Property BE_NettopreisStueck() As Double Implements selviMex.EDI_BestPos.BE_NettopreisStueck
            Get
                Return _realObject.BE_NettopreisStueck
            End Get
            Set(ByVal value As Double)
                _realObject.BE_NettopreisStueck = value
            End Set
        End Property

        ''' <summary>
        ''' Unlike its neighbours this member carries the ABF_ prefix, and it is forwarded under the
        ''' same name.
        ''' </summary>
        Public Property ABF_Einzelpreis() As Double Implements selviMex.EDI_BestPos.ABF_Einzelpreis
            Get
                Return _realObject.ABF_Einzelpreis
            End Get
            Set(ByVal value As Double)
                _realObject.ABF_Einzelpreis = value
            End Set
        End Property

        ''' <summary>
        ''' The number and BE_FehlerText are separate plain properties; setting one does not change
        ''' the other in this wrapper.
        ''' </summary>
        Public Property BE_Fehlernummer() As Integer Implements selviMex.EDI_BestPos.BE_Fehlernummer
            Get
                Return _realObject.BE_Fehlernummer
            End Get
            Set(ByVal value As Integer)
                _realObject.BE_Fehlernummer = value
            End Set
        End Property

        Public Property BE_FehlerText() As String Implements selviMex.EDI_BestPos.BE_FehlerText
            Get
                Return _realObject.BE_FehlerText
            End Get
            Set(ByVal value As String)
                _realObject.BE_FehlerText = value
            End Set
        End Property

        ''' <summary>
        ''' BE_ArtikelNrKaeufer is backed by BE_ArtikelNummerKaeufer on the real object.
        ''' </summary>
        Public Property BE_ArtikelNrKaeufer() As String Implements selviMex.EDI_BestPos.BE_ArtikelNrKaeufer
            Get
                Return _realObject.BE_ArtikelNummerKaeufer
            End Get
            Set(ByVal value As String)
                _realObject.BE_ArtikelNummerKaeufer = value
            End Set
        End Property

        Public Property BE_PosMasseinheitEDIFACT() As String Implements selviMex.EDI_BestPos.BE_PosMasseinheitEDIFACT
            Get
                Return _realObject.BE_PosMasseinheitEDIFACT
            End Get
            Set(ByVal value As String)
                _realObject.BE_PosMasseinheitEDIFACT = value
            End Set
        End Property

        ''' <summary>
        ''' BE_EAN and BE_PosEANEDIFACT are independent properties; the wrapper does not copy one
        ''' into the other.
        ''' </summary>
        Public Property BE_PosEANEDIFACT() As String Implements selviMex.EDI_BestPos.BE_PosEANEDIFACT
            Get
                Return _realObject.BE_PosEANEDIFACT
            End Get
            Set(ByVal value As String)
                _realObject.BE_PosEANEDIFACT = value
            End Set
        End Property

        ''' <summary>
        ''' A Double factor passed through unvalidated, so zero or negative values reach the real
        ''' object as given.
        ''' </summary>
        Public Property BE_PosUmrechnungEdifactMEBasisME() As Double Implements selviMex.EDI_BestPos.BE_PosUmrechnungEdifactMEBasisME
            Get
                Return _realObject.BE_PosUmrechnungEdifactMEBasisME
            End Get
            Set(ByVal value As Double)
                _realObject.BE_PosUmrechnungEdifactMEBasisME = value
            End Set
        End Property

        ''' <summary>
        ''' Nothing passes through in both directions. Otherwise a read wraps the underlying
        ''' collection in a new Interop90 UserPropertyCollection, and a write unwraps the argument
        ''' with GetRealObject.
        ''' </summary>
        Public Property UserProperties() As OLSysIInterop90.UserPropertyCollection Implements selviMex.EDI_BestPos.UserProperties
            Get
                If _realObject.UserProperties Is Nothing Then
                    Return Nothing
                Else
                    Return New Sagede.OfficeLine.Interop90.UserPropertyCollection(_realObject.UserProperties)
                End If

            End Get
            Set(ByVal value As OLSysIInterop90.UserPropertyCollection)
                If value Is Nothing Then
                    _realObject.UserProperties = Nothing
                Else
                    ' Only the Sagede.OfficeLine.Interop90 implementation can be unwrapped;
                    ' another implementation of the interface raises InvalidCastException.
                    _realObject.UserProperties = CType(value, Sagede.OfficeLine.Interop90.UserPropertyCollection).GetRealObject
                End If
            End Set
        End Property

        Public Property UserDefinedProperty(ByVal name As String) As Object Implements selviMex.EDI_BestPos.UserDefinedProperty
            Get
                Return _realObject.UserDefinedProperty(name)
            End Get
            Set(ByVal value As Object)
                ' Only the setter calls COMInteropHelper.HandleString on the name before the
                ' write; reads use the name unchanged.
                Sagede.Core.Tools.COMInteropHelper.HandleString(name)
                _realObject.UserDefinedProperty(name) = value
            End Set
        End Property


    End Class
End Namespace
