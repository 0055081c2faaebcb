' Engine of the MDE documents (belnetor.OfficeLine.Wawi.MDE): MdeRueckMeldung.
Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdeRueckMeldung

        Public Function Initialize(man As Sagede.OfficeLine.Engine.Mandant) As Boolean
            Throw New NotImplementedException()
        End Function
        Public Property MachineID As String
        Public Property ReferenzBelPosId As Integer
        Public Property ReferenzBelId As Integer
        Public Property MdeRueckMeldungID As Integer
        Public Property FARueckmeldungID As Integer
        Public Property ArbeitsplatzNummer As String
        Public Property RowGuid As String
        Public Property RueckmeldungNummer As String
        Public Property Status As Short
        Public Property Statusbearbeiter As String
        Public Property Statusdatum As Date
        Public Property MdeErfasserStart As String
        Public Property MdeErfasserEnde As String
        Public Property MdeFehler As String
        Public Property MdeWarnungen As String
        Public Property Errors As Sagede.OfficeLine.Shared.ApplicationStateInfo
        Public Property AenderungsNummer As Integer
        Public Property Typ As Short
        Public Property TypString As String
        Public Property PosType As Object
        Public Property IstRuesten As Boolean
        Public Property Mitarbeiternummer As String
        Public Property DatumZeitStart As Date
        Public Property DatumZeitEnde As Date
        Public Property PauseBeginn As Date
        Public Property PauseEnde As Date
        Public Property Menge As Decimal
        Public Property MengeGut As Decimal
        Public Property IstEnde As Boolean
        Public Property Stillstandnummer As String
        Public Property istFehler As Boolean
        Public Property istWarnung As Boolean
        Public Function Warnungen(del As String) As String
            Throw New NotImplementedException()
        End Function
        Public Function Fehler(del As String) As String
            Throw New NotImplementedException()
        End Function
        Public Function Save(lSaveMode As MdeEnum.MDE_SAVE_MODE) As Boolean
            Throw New NotImplementedException()
        End Function
        Public Function Load(machineID As String, mdeRueckMeldungID As Integer, referenzBelId As Integer, referenzBelPosId As Integer, lMode As MdeEnum.MDE_SAVE_MODE, aenderungsNummer As Integer) As Boolean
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
        Public Sub CopyValues(source As MdeRueckMeldung, onlyInfos As Boolean)
            Throw New NotImplementedException()
        End Sub
        Public Function Equal(posRM As MdeRueckMeldung) As Boolean
            Throw New NotImplementedException()
        End Function
        Public Function Save2PPSRueckmeldung(addIn As Object, silentValidation As Boolean, errorsReal As Object) As Boolean
            Throw New NotImplementedException()
        End Function
        Public Sub ProtokollAddRecord(protokollJobId As Integer)
            Throw New NotImplementedException()
        End Sub

    End Class

End Namespace
