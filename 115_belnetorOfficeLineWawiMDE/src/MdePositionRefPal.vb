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
        Public Property istFehler As Boolean
        Public Property istWarnung As Boolean
        Public Function Warnungen(del As String) As String
            Throw New NotImplementedException()
        End Function
        Public Function Fehler(del As String) As String
            Throw New NotImplementedException()
        End Function
        Public Function Initialize(man As Sagede.OfficeLine.Engine.Mandant) As Boolean
            Throw New NotImplementedException()
        End Function
        Public Function Save(lSaveMode As MdeEnum.MDE_SAVE_MODE, aenderungsNummer As Integer) As Boolean
            Throw New NotImplementedException()
        End Function
        Public Function Load(machId As String, sessionID As Integer, res As Object, belPosID As Integer, mdeBelPosPalID As Integer, referenzBelPosId As Integer, referenzBelPosStId As Integer, lSaveMode As MdeEnum.MDE_SAVE_MODE, aenderungsNummer As Integer) As Boolean
            Throw New NotImplementedException()
        End Function
        Public Sub Clear()
            Throw New NotImplementedException()
        End Sub
        Public Sub ClearFehler()
            Throw New NotImplementedException()
        End Sub
        Public Function Delete() As Boolean
            Throw New NotImplementedException()
        End Function
        Public Sub CopyValues(source As MdePositionRefPal, arg1 As Object, onlyInfos As Boolean)
            Throw New NotImplementedException()
        End Sub
        Public Function Equal(posRefCh As MdePositionRefPal) As Boolean
            Throw New NotImplementedException()
        End Function
        Public Sub RueckmeldungGescannt(gescanntDatum As Date, transportEinheit As String, lagerplatzIDNew As Integer)
            Throw New NotImplementedException()
        End Sub
        Public Sub SetParent(parent As MdePositionReferenz)
            Throw New NotImplementedException()
        End Sub
        Public Sub Dispose()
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
