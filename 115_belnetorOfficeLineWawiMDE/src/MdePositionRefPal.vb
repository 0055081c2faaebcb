' Engine of the MDE documents (belnetor.OfficeLine.Wawi.MDE): MdePositionRefPal.
Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdePositionRefPal

        ''' <summary>
        ''' Gives the company through Mandant when Initialize gave none; SetParent and
        ''' AddMdePositionPalette copy the keys below from it.
        ''' </summary>
        Public Property Parent As MdePositionReferenz
        Public Property MachineID As String
        Public Property sessionId As Integer
        Public Property MdeBelID As Object
        Public Property MdeBelPosId As Integer
        Public Property MdeBelPosPalID As Integer
        Public Property ReferenzBelPosId As Integer
        Public Property ReferenzBelPosStId As Integer
        Public Property AenderungsNummer As Integer
        ''' <summary>
        ''' The NVE as text, "" for none; it is stored as bigint through NveWert and read back
        ''' through Nve, which restores an 18th leading zero.
        ''' </summary>
        Public Property Versandeinheit As String
        Public Property Belegjahr As Short
        Public Property StID As Integer
        Public Property ReferenzStID As Integer
        Public Property Menge As Decimal
        Public Property MengeBasis As Decimal
        Public Property GescanntMitVersandeinheit As String
        Public Property GescanntMitBelegJahr As Short
        Public Property RowGuid As String
        ''' <summary>
        ''' Declared as Object; the data code creates an ApplicationStateInfo here and casts to it.
        ''' </summary>
        Public Property Errors As Object
        ''' <summary>
        ''' Reports the pallet (Versandeinheit, Belegjahr) scanned: its row of the pallet engine's abaPaletten takes the
        ''' scan date, and the transport unit and the new bin where given ("" and 0 keep the pallet's). An unknown
        ''' pallet is an error of this reference.
        ''' </summary>
        Public Sub RueckmeldungGescannt(gescanntDatum As Date, transportEinheit As String, lagerplatzIDNew As Integer)
            ' Mandant must be set, or Mandant.MainDevice throws NullReferenceException. The pallet
            ' row is matched only by company, NVE and year, not by any MDE key.
            Dim cmd = Mandant.MainDevice.GenericConnection.CreateSqlStringCommand("UPDATE abaPaletten SET GescanntDatum = @Datum, Transporteinheit = CASE WHEN @Nte = '' THEN Transporteinheit ELSE @Nte END, LagerplatzID = CASE WHEN @Platz = 0 THEN LagerplatzID ELSE @Platz END WHERE Mandant = @Mandant AND Versandeinheit = @Nve AND Belegjahr = @Jahr")
            cmd.AppendInParameter("Datum", GetType(Date), gescanntDatum)
            ' A Nothing transport unit is sent as "", so it also keeps the pallet's transport
            ' unit.
            cmd.AppendInParameter("Nte", GetType(String), If(transportEinheit, ""))
            cmd.AppendInParameter("Platz", GetType(Integer), lagerplatzIDNew)
            cmd.AppendInParameter("Mandant", GetType(Short), Mandant.Id)
            ' An empty Versandeinheit is sent as NULL, and a comparison with NULL matches no row,
            ' so that case always ends in the not-found error below.
            cmd.AppendInParameter("Nve", GetType(Long), NveWert(Versandeinheit))
            cmd.AppendInParameter("Jahr", GetType(Short), Belegjahr)
            ' Nothing is returned; a caller sees the outcome only in Errors, which is created here
            ' if neither Load nor Initialize has run. The not-found code is 2, while Load uses 1.
            If cmd.ExecuteNonQuery() = 0 Then
                If Errors Is Nothing Then Errors = New Sagede.OfficeLine.Shared.ApplicationStateInfo()
                CType(Errors, Sagede.OfficeLine.Shared.ApplicationStateInfo).AppendError(2, "Palette " & Versandeinheit & "/" & Belegjahr & " nicht gefunden")
            End If
        End Sub
        ''' <summary>
        ''' Get and Set both go to the field of that name in UserProperties; Clear replaces that
        ''' collection, so earlier values are gone.
        ''' </summary>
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
