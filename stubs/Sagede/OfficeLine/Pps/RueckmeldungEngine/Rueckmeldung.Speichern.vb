' Stand-in for the ERP host SDK's production feedback (Sagede.OfficeLine.Pps.RueckmeldungEngine.Rueckmeldung):
' the document handle, the bins, hook values, the material receipt kind, and saving the feedback
' to the host table KHKPpsRueckmeldungen (one row per bin position, or one row without a bin).
Imports Sagede.OfficeLine.Shared

Namespace Sagede.OfficeLine.Pps.RueckmeldungEngine

    Partial Public Class Rueckmeldung

        Public Enum MaterialZugangArten
            Standard = 0
            InFertigungBuchen = 1
        End Enum

        Public Property MaterialZugangArt As MaterialZugangArten
        Public ReadOnly Property DcmProperties As New ParameterBag

        ''' <summary>The production order's document handle (FaBelID).</summary>
        Public Property BelegHandle As Integer
            Get
                Return FaBelID
            End Get
            Set(value As Integer)
                FaBelID = value
            End Set
        End Property

        Public Property Lagerplaetze As Sagede.OfficeLine.Wawi.LagerEngine.LagerPositionCollection
            Get
                Return LagerPositionen
            End Get
            Set(value As Sagede.OfficeLine.Wawi.LagerEngine.LagerPositionCollection)
                LagerPositionen = value
            End Set
        End Property

        Public Function Save() As Boolean
            If Handle = 0 Then Handle = Mandant.GetTan("KHKPpsRueckmeldungen")
            Dim plaetze = If(LagerPositionen IsNot Nothing AndAlso LagerPositionen.Count > 0, LagerPositionen.Select(Function(p) New With {p.PlatzHandle, p.Menge}).ToList(), {New With {.PlatzHandle = 0, .Menge = Menge}}.ToList())
            For Each p In plaetze
                Dim cmd = Mandant.MainDevice.GenericConnection.CreateSqlStringCommand("INSERT INTO KHKPpsRueckmeldungen (Mandant, RueckmeldungID, RueckmeldungTyp, FaBelID, Artikelnummer, AuspraegungID, Menge, PlatzID, MaterialZugangArt) VALUES (@Mandant, @ID, @Typ, @FaBelID, @Art, @Ausp, @Menge, @PlatzID, @Zugang)")
                cmd.AppendInParameter("Mandant", GetType(Short), Mandant.Id)
                cmd.AppendInParameter("ID", GetType(Integer), Handle)
                cmd.AppendInParameter("Typ", GetType(Short), RueckmeldungTyp)
                cmd.AppendInParameter("FaBelID", GetType(Integer), FaBelID)
                cmd.AppendInParameter("Art", GetType(String), Artikelnummer)
                cmd.AppendInParameter("Ausp", GetType(Integer), AuspraegungId)
                cmd.AppendInParameter("Menge", GetType(Decimal), p.Menge)
                cmd.AppendInParameter("PlatzID", GetType(Integer), p.PlatzHandle)
                cmd.AppendInParameter("Zugang", GetType(Short), CShort(MaterialZugangArt))
                cmd.ExecuteNonQuery()
            Next
            Return True
        End Function

    End Class

End Namespace
