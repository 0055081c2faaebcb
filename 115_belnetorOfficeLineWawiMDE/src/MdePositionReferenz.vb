' Engine of the MDE documents (belnetor.OfficeLine.Wawi.MDE): MdePositionReferenz.
Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdePositionReferenz

        ''' <summary>
        ''' Holds one reference from an MDE document position to a host document line as plain
        ''' properties with no logic of its own. It carries the keys of the MDE row, the referenced
        ''' document line, the ordered, base and processed quantities, and the cost assignment. It
        ''' also holds the host document created from the reference and its lot, serial and pallet
        ''' entries. Parent links back to the owning MdeBelegPosition.
        ''' </summary>
        Public Property Parent As MdeBelegPosition
        Public Property MachineID As String
        Public Property SessionId As Integer
        ''' <summary>
        ''' Typed Object rather than Integer like the other IDs; MdeProtokoll.Schreiben shows such
        ''' an MDE document ID being turned into a Long or Nothing.
        ''' </summary>
        Public Property MdeBelID As Object
        Public Property MdeBelPosId As Integer
        Public Property AenderungsNummer As Integer
        Public Property ReferenzTyp As String
        Public Property Referenznummer As String
        Public Property ReferenzBelId As Integer
        Public Property ReferenzBelPosId As Integer
        Public Property ReferenzBelPosStId As Integer
        Public Property Menge As Decimal
        Public Property MengeBasis As Decimal
        Public Property MengeVerarbeitet As Decimal
        Public Property VorPosId As Integer
        Public Property Liefertermin As Date
        Public Property Kostenstelle As String
        Public Property Kostentraeger As String
        Public Property IstVerarbeitet As Boolean
        Public Property BelIdKHK As Integer
        Public Property BelegnummerKHK As String
        Public Property BelPosIdKHK As Integer
        Public Property Typ As Short
        Public Property RowGuid As String
        ''' <summary>
        ''' Chargen and Seriennummern use the host stock engine's collections, separate from the
        ''' MdePosRef lists below.
        ''' </summary>
        Public Property Chargen As Sagede.OfficeLine.Wawi.LagerEngine.ChargenEintragCollection
        Public Property Seriennummern As Sagede.OfficeLine.Wawi.LagerEngine.SeriennummernEintragCollection
        Public Property MdePosRefSeriennummern As MdePosRefSNummern
        Public Property MdePosRefChargen As MdePosRefChargen
        Public Property MdePosRefPaletten As MdePosRefPaletten
        Public Property Errors As Object
        Public Property ToLagerPos As Sagede.OfficeLine.Wawi.LagerEngine.LagerPosition

    End Class

End Namespace
