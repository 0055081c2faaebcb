' Engine of the MDE documents (belnetor.OfficeLine.Wawi.MDE): MdePositionRefCh.
Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdePositionRefCh

        Public Property Parent As MdePositionReferenz
        Public Property MachineID As String
        Public Property sessionId As Integer
        Public Property MdeBelID As Object
        Public Property MdeBelPosId As Integer
        Public Property MdeBelPosChID As Integer
        Public Property ReferenzBelPosId As Integer
        Public Property ReferenzBelPosStId As Integer
        Public Property AenderungsNummer As Integer
        Public Property Charge As String
        Public Property Menge As Decimal
        Public Property RowGuid As String
        Public Property Errors As Object
        Public Function Save(lSaveMode As MdeEnum.MDE_SAVE_MODE, aenderungsNummer As Integer) As Boolean
            Throw New NotImplementedException()
        End Function
        Public Function Load(machId As String, sessionID As Integer, res As Object, belPosID As Integer, mdeBelPosChID As Integer, referenzBelPosId As Integer, referenzBelPosStId As Integer, lSaveMode As MdeEnum.MDE_SAVE_MODE, aenderungsNummer As Integer) As Boolean
            Throw New NotImplementedException()
        End Function
        Public Property Delete As Boolean

    End Class

End Namespace
