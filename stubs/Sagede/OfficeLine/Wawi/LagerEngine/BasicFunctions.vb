' Stand-in for the ERP host SDK's stock helpers (Sagede.OfficeLine.Wawi.LagerEngine.BasicFunctions).
Namespace Sagede.OfficeLine.Wawi.LagerEngine

    Public NotInheritable Class BasicFunctions

        ''' <summary>Adds a copy of each stock position of source to target.</summary>
        Public Shared Sub CopyValuesCollectionLagerplatz(source As LagerPositionCollection, target As LagerPositionCollection)
            For Each p In source
                target.Add(New LagerPosition With {.PlatzId = p.PlatzId, .Lagerkennung = p.Lagerkennung, .Menge = p.Menge, .MengeBasis = p.MengeBasis,
                                                   .Chargen = p.Chargen, .Seriennummern = p.Seriennummern})
            Next
        End Sub

    End Class

End Namespace
