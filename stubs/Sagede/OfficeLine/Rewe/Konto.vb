' Stand-in for the ERP host SDK's account object (Sagede.OfficeLine.Rewe.Konto): a ledger or personal
' account number with its name.
Namespace Sagede.OfficeLine.Rewe

    Public Class Konto

        Public Sub New(kto As String)
            Me.Kto = kto
        End Sub

        Public ReadOnly Property Kto As String
        Public Property Bezeichnung As String = ""

    End Class

End Namespace
