' Engine of the MDE documents (belnetor.OfficeLine.Wawi.MDE): MdeBelegPosition.
Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdeBelegPosition

        ''' <summary>
        ''' MachineID, SessionId and MdeBelID are the document keys; together with MdeBelPosId they
        ''' identify the stored row. Load or SetParentMdeBeleg sets them.
        ''' </summary>
        Public Property MachineID As String
        Public Property SessionId As Integer
        Public Property MdeBelID As Long
        Public Property MdeBelPosId As Integer
        Public Property Artikelnummer As String
        ''' <summary>
        ''' The owning document. Mandant falls back to its company, and SaveFehler takes the
        ''' document fields for the protocol from it.
        ''' </summary>
        Public Property Parent As MdeBeleg
        Public Property AenderungsNummer As Integer
        Public Property PosIndex As Integer
        Public Property AuspraegungID As Integer
        Public Property lPosType As MdeEnum.aoMdePositionsTypen
        Public Property EANNummer As String
        Public Property Bezeichnung1 As String
        Public Property Bezeichnung2 As String
        Public Property Menge As Decimal
        Public Property MengeBasis As Decimal
        ''' <summary>
        ''' Load, Save, CopyValues and Equal neither read nor write this quantity.
        ''' </summary>
        Public Property MengeVerarbeitet As Decimal
        Public Property Mengeneinheit As String
        Public Property MengeArt As Short
        Public Property LagerplatzID As Integer
        Public Property Einzelpreis As Decimal
        Public Property Rabatt As Decimal
        Public Property Rabattbetrag As Decimal
        Public Property Nachweispflicht As Short
        Public Property Chargenpflicht As Short
        Public Property MdePosReferenzen As MdePosReferenzen
        Public Property SollbelegBelPosId As Integer
        Public Property Gesamtpreis As Decimal
        Public Property HerkunftsLPKennung As Integer
        Public Property FarbeID As Integer
        Public Property MengeFaktor As Decimal
        Public Property MdeBelPosStID As Integer
        ''' <summary>
        ''' AddMdePositionStuecklistenItem sets Kopf on the head line and Komponente on each
        ''' component.
        ''' </summary>
        Public Property StuecklistenTyp As MdeEnum.MdeStuecklistenTypen
        Public Property Stueckliste As MdePositionStuecklisten
        Public Property Memo As String
        Public Property Status As Short
        Public Property RowGuid As String
        Public Property Errors As Sagede.OfficeLine.Shared.ApplicationStateInfo
        ''' <summary>
        ''' A new collection is created with the object, and Clear replaces it.
        ''' </summary>
        Public Property UserProperties As New Sagede.OfficeLine.Engine.UserDefinedFieldCollection
        Public Property CollectionKey As String
        ''' <summary>
        ''' Reads or writes the Value of the collection entry with the given name.
        ''' </summary>
        Public Property UserDefinedProperty(name As String) As Object
            Get
                Return UserProperties(name).Value
            End Get
            Set(value As Object)
                UserProperties(name).Value = value
            End Set
        End Property
        Public Property addMdePositionReferenz As Object
        ''' <summary>
        ''' Writes the errors of the position as an error entry of the MDE protocol for its document, led by the
        ''' position ("MDE-Position 2 (A100): ..."); overwrite removes the position's earlier error entries first.
        ''' Nothing is written without errors.
        ''' </summary>
        Public Function SaveFehler(overwrite As Boolean) As Boolean
            ' The prefix names the position and its article, e.g. "MDE-Position 2 (A100): ". It
            ' also serves as the LIKE pattern below.
            Dim kopf = "MDE-Position " & MdeBelPosId & " (" & Artikelnummer & "): "
            If overwrite Then
                ' Removes this document's earlier error entries whose text starts with the prefix.
                ' The "(" after the id keeps position 2 from matching position 12.
                Dim del = MdeBeleg.Schluessel(Mandant, "DELETE FROM abaMdeProtokoll WHERE Mandant = @Mandant AND MdeMachineID = @MachineID AND MdeSessionID = @SessionID AND MdeBelID = @MdeBelID AND ProtokollTyp = @Typ AND FehlerText LIKE @Kopf", MachineID, SessionId, MdeBelID)
                del.AppendInParameter("Typ", GetType(Short), CShort(MdeEnum.MDE_PROTOKOLL_TYPEN.MDE_PROTOKOLL_TYP_FEHLER))
                del.AppendInParameter("Kopf", GetType(String), kopf & "%")
                del.ExecuteNonQuery()
            End If
            ' An empty error text means there is nothing to log, and the call reports success.
            Dim text = Fehler(vbCrLf)
            If text = "" Then Return True
            ' Without a parent, a blank document supplies the document fields, so the entry is
            ' still written under the position's own keys.
            Dim b = If(Parent, New MdeBeleg())
            ' Writes one error record: the position's keys, the document's key, type, date, year
            ' and recipient, zeros and empty strings for the remaining values, and the prefixed
            ' text.
            Return MdeBasicFunctions.MdeProtokollAddRecord(Mandant, 0, MdeEnum.MDE_PROTOKOLL_TYPEN.MDE_PROTOKOLL_TYP_FEHLER, MachineID, SessionId, MdeBelID, b.MdeBelegKennzeichen, b.MdeBelegArt,
                                                           b.Belegkennzeichen, b.Belegart, 0, "", b.Belegdatum, b.Belegjahr, b.Empfaenger, b.Matchcode, 0, 0, 0, 0, "", kopf & text)
        End Function
        Public Property Eigenschaften As MdeObjektEigenschaften

    End Class

End Namespace
