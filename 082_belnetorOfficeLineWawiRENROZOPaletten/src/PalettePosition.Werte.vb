' Own package belnetor.OfficeLine.Wawi.RENROZO.Paletten: the plain values of a pallet line.
Namespace belnetor.OfficeLine.Wawi.RENROZO.Paletten

    Partial Public Class PalettePosition
        ''' <summary>
        ''' Purchase-side quantity fields follow. They are set by SetMenge(menge, mengeneinheit,
        ''' mengeEKUmrechnung, mengeEKNKS) and used by Faktor(3).
        ''' </summary>
        Public Property ReferenzStID As Integer
        Public Property StuecklistenTyp As Short
        Public Property UrsprungsVersandeinheit As String = ""
        Public Property UrsprungsBelegJahr As Short
        Public Property UrsprungsMenge As Decimal
        Public Property UrsprungsME As String = ""
        ''' <summary>
        ''' Quantity kind of Menge: 1 storage, 2 sales, 3 purchase. Any other value is treated as
        ''' the base unit by Faktor and Einheit.
        ''' </summary>
        Public Property Mengeart As Short
        Public Property MengeartHandelseinheit As Short
        Public Property MengeartVerbrauchereinheit As Short
        Public Property Menge As Decimal
        Public Property MengeBasisEinheit As String = ""
        ''' <summary>
        ''' Number of decimals used to round MengeBasis. The constructor sets it to 6.
        ''' </summary>
        Public Property MengeBasisNKS As Short
        ''' <summary>
        ''' Base units per sales unit. Like the other conversion factors it starts at 1, and Faktor
        ''' reads 0 as 1.
        ''' </summary>
        Public Property MengeVKUmrechnung As Decimal
        Public Property MengeVKEinheit As String = ""
        Public Property MengeVKNKS As Short
        Public Property MengeEKUmrechnung As Decimal
        Public Property MengeEKEinheit As String = ""
        Public Property MengeEKNKS As Short
        Public Property MengeLagerUmrechnung As Decimal
        Public Property MengeLagerEinheit As String = ""
        Public Property MengeLagerNks As Short
        Public Property MengeVPUmrechnung As Decimal
        Public Property MengeVPEinheit As String = ""
        Public Property MengeVPNKS As Short
        ''' <summary>
        ''' Recalc derives this as MengeBasis divided by MengeHandelseinheitUmrechnung, with 0 read
        ''' as 1.
        ''' </summary>
        Public Property MengeHandelseinheiten As Decimal
        Public Property MengeHandelseinheitUmrechnung As Decimal
        Public Property MengeHandelseinheitNks As Short
        ''' <summary>
        ''' RecalcMengenUmrechnungVerbrauchereinheitenJeHandelseinheit derives this. Example: a
        ''' trade unit of 12 base units and a consumer unit of 2 give 6.
        ''' </summary>
        Public Property MengeVerbrauchereinheitenJeHandelseinheit As Decimal
        Public Property MengeVerbrauchereinheiten As Decimal
        ''' <summary>
        ''' Held as Double while the other factors are Decimal, so every calculation converts it
        ''' with CDec.
        ''' </summary>
        Public Property MengeVerbrauchereinheitUmrechnung As Double
        Public Property MengeVerbrauchereinheitNks As Short
        Public Property Nettogewicht As Decimal
        Public Property Bruttogewicht As Decimal
        Public Property Taragewicht As Decimal
        Public Property AuspraegungID As Integer
        Public Property Mengeneinheit As String = ""
        Public Property MEHandelseinheit As String = ""
        Public Property MEVerbrauchereinheit As String = ""
        Public Property StuecklistenAndruck As Boolean
        Public Property StatusDatum As Date = #1/1/1900#
        Public Property Langtext As String = ""
        ''' <summary>
        ''' RecalcPackschema multiplies this with AnzahlLagen and the trade unit factor to get a
        ''' full pallet's base quantity.
        ''' </summary>
        Public Property AnzahlIEKartonProLage As Integer
        Public Property AnzahlLagen As Integer
        Public Property SourceRefStID As Integer
        Public Property SourceStID As Integer
        Public Property SourceBelegJahr As Short
        Public Property Bezeichnung1 As String = ""
        Public Property Bezeichnung2 As String = ""
        Public Property EANHandelseinheit As String = ""
        Public Property EANHandelseinheitIndustrie As String = ""
        Public Property EANVerbrauchereinheit As String = ""
        Public Property GUID As String = ""
        Public Property ReferenzArtikelnummer As String = ""
        Public Property SourceNVE As String = ""
        Public Property StatusBearbeiter As String = ""
    End Class

End Namespace
