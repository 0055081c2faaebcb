Namespace belnetor.OfficeLine.Wawi.UI.Adressen.BusinessLogic

    Public Class UiAdressenEnum

        ''' <summary>What an address import creates; abaIUIAdressen90.UIAdressImportModes carries the same values.</summary>
        Public Enum UiAdressImportModes
            ''' <summary>Addresses only.</summary>
            Adressen = 0
            ''' <summary>Addresses with a customer account (column Kto).</summary>
            Kunden = 1
            ''' <summary>Addresses with a supplier account (column Kto).</summary>
            Lieferanten = 2
        End Enum

    End Class

End Namespace
