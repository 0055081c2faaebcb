' Engine of the MDE documents (belnetor.OfficeLine.Wawi.MDE): MdeObjektEigenschaften.
Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdeObjektEigenschaften
        Inherits List(Of MdeObjektEigenschaft)


    End Class

End Namespace
