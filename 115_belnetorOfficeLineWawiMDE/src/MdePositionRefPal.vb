' Engine of the MDE documents (belnetor.OfficeLine.Wawi.MDE): MdePositionRefPal.
Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdePositionRefPal

        Public Property Parent As MdePositionReferenz
        Public Property MachineID As String
        Public Property sessionId As Integer
        Public Property MdeBelID As Object
        Public Property MdeBelPosId As Integer
        Public Property MdeBelPosPalID As Integer
        Public Property ReferenzBelPosId As Integer
        Public Property ReferenzBelPosStId As Integer
        Public Property AenderungsNummer As Integer
        Public Property Versandeinheit As String
        Public Property Belegjahr As Short
        Public Property StID As Integer
        Public Property ReferenzStID As Integer
        Public Property Menge As Decimal
        Public Property MengeBasis As Decimal
        Public Property GescanntMitVersandeinheit As String
        Public Property GescanntMitBelegJahr As Short
        Public Property RowGuid As String
        Public Property Errors As Object
        Public Sub RueckmeldungGescannt(gescanntDatum As Date, transportEinheit As String, lagerplatzIDNew As Integer)
            Throw New NotImplementedException()
        End Sub
        Public Property UserDefinedProperty(sName As String) As Object
            Get
                Return UserProperties(sName).Value
            End Get
            Set(value As Object)
                UserProperties(sName).Value = value
            End Set
        End Property
        Public Property UserProperties As New Sagede.OfficeLine.Engine.UserDefinedFieldCollection

    End Class

End Namespace
