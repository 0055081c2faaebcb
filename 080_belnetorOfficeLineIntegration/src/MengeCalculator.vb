' Own package belnetor.OfficeLine.Integration: converts an article quantity between its base unit and
' the storage/sales/packing units by the article's conversion factors (units per base unit).
Namespace belnetor.OfficeLine.Integration

    Public Class MengeCalculator

        Public Property Basismengeneinheit As String = ""
        Public Property Lagermengeneinheit As String = ""
        Public Property Verkaufsmengeneinheit As String = ""
        Public Property VerpackungseinheitVK As String = ""
        Public Property DezimalstellenBasis As Short = 3
        Public Property DezimalstellenLager As Short = 3
        Public Property DezimalstellenVK As Short = 3
        ''' <summary>Base units per storage unit.</summary>
        Public Property UmrechnungsfaktorLME As Decimal = 1D
        ''' <summary>Base units per sales unit.</summary>
        Public Property UmrechnungsfaktorVK As Decimal = 1D
        ''' <summary>Sales units per packing unit.</summary>
        Public Property UmrechnungsfaktorVPVK As Decimal = 1D

        ''' <summary>
        ''' Gives the conversion factor for mengeart. A factor of 0 is replaced by 1, so GetMenge
        ''' never divides by zero. Einkaufsmenge uses UmrechnungsfaktorVK times
        ''' UmrechnungsfaktorVPVK (e.g. 6 × 4 = 24), and Basismenge or any other kind uses 1.
        ''' </summary>
        Private Function Faktor(mengeart As OLAbfITool90.AbfArtikelMengenart) As Decimal
            Select Case mengeart
                Case OLAbfITool90.AbfArtikelMengenart.olLagermenge : Return If(UmrechnungsfaktorLME = 0D, 1D, UmrechnungsfaktorLME)
                Case OLAbfITool90.AbfArtikelMengenart.olVerkaufsmenge : Return If(UmrechnungsfaktorVK = 0D, 1D, UmrechnungsfaktorVK)
                Case OLAbfITool90.AbfArtikelMengenart.olEinkaufsmenge : Return If(UmrechnungsfaktorVK * UmrechnungsfaktorVPVK = 0D, 1D, UmrechnungsfaktorVK * UmrechnungsfaktorVPVK)
                Case Else : Return 1D
            End Select
        End Function

        ''' <summary>
        ''' Einkaufsmenge and Verkaufsmenge both round to DezimalstellenVK; only Lagermenge and
        ''' Basismenge have their own decimals.
        ''' </summary>
        Private Function Stellen(mengeart As OLAbfITool90.AbfArtikelMengenart) As Integer
            Select Case mengeart
                Case OLAbfITool90.AbfArtikelMengenart.olLagermenge : Return DezimalstellenLager
                Case OLAbfITool90.AbfArtikelMengenart.olBasismenge : Return DezimalstellenBasis
                Case Else : Return DezimalstellenVK
            End Select
        End Function

        ''' <summary>
        ''' Divides the base quantity by the factor and rounds. For example, 10 base units with
        ''' UmrechnungsfaktorLME 4 and DezimalstellenLager 3 give 2.5. Math.Round on Decimal rounds
        ''' a midpoint to the even digit, and decimals outside 0 to 28 throw.
        ''' </summary>
        Public Function GetMenge(mengeBasis As Decimal, mengeart As OLAbfITool90.AbfArtikelMengenart) As Decimal
            Return Math.Round(mengeBasis / Faktor(mengeart), Stellen(mengeart))
        End Function

        ''' <summary>
        ''' Inverse of GetMenge, always rounded to DezimalstellenBasis: 2.5 storage units × 4 gives
        ''' 10 base units.
        ''' </summary>
        Public Function GetMengeBasis(menge As Decimal, mengeart As OLAbfITool90.AbfArtikelMengenart) As Decimal
            Return Math.Round(menge * Faktor(mengeart), DezimalstellenBasis)
        End Function

    End Class

End Namespace
