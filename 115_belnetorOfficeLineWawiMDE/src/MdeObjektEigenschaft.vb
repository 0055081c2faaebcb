' Engine of the MDE documents (belnetor.OfficeLine.Wawi.MDE): MdeObjektEigenschaft.
Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdeObjektEigenschaft

        Public Property Eigenschaft As String
        Public Property Eigenschaften As MdeObjektEigenschaften
        Public Property Wert As String

    End Class

End Namespace
