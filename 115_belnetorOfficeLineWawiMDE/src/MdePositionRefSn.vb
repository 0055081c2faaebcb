' Engine of the MDE documents (belnetor.OfficeLine.Wawi.MDE): MdePositionRefSn.
Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdePositionRefSn

        Public Property Parent As MdePositionReferenz
        Public Property MachineID As String
        Public Property SessionID As Integer
        Public Property MdeBelID As Object
        Public Property MdeBelPosId As Integer
        Public Property MdeBelPosSnId As Integer
        Public Property ReferenzBelPosId As Integer
        Public Property ReferenzBelPosStId As Integer
        Public Property AenderungsNummer As Integer
        Public Property Seriennummer As String
        Public Property RowGuid As String
        Public Property Errors As Sagede.OfficeLine.Shared.ApplicationStateInfo
        Public Property ToSeriennummernEintrag As Object
        Public Function Save(lSaveMode As MdeEnum.MDE_SAVE_MODE, aenderungsNummer As Integer) As Boolean
            Throw New NotImplementedException()
        End Function
        Public Property Delete As Boolean
        Public Function Load(machId As String, sessionID As Integer, iBelegID As Object, belPosID As Integer, mdeBelPosSnID As Integer, referenzBelPosId As Integer, referenzBelPosStId As Integer, lSaveMode As MdeEnum.MDE_SAVE_MODE, aenderungsNummer As Integer) As Boolean
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
