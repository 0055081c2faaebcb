' Own package belnetor.OfficeLine.Wawi.RENROZO.Paletten.Jobs: master data a label job reads.
Namespace belnetor.OfficeLine.Wawi.RENROZO.Paletten.Jobs

    Public NotInheritable Class EtikettenJobDataProvider

        Private Sub New()
        End Sub

        ''' <summary>The article's weights per unit from its label configuration; the job's weights follow.</summary>
        Public Shared Sub ReadGewichte(job As EtikettenJob)
            Dim c = EtikettenConfigDataProvider.GetConfig(job.Mandant, job.Artikelnummer, job.AuspraegungId, "", True, False)
            If c Is Nothing Then Return
            job.GewichtBasisNetto = c.GewichtBasisNetto : job.GewichtBasisBrutto = c.GewichtBasisBrutto
            job.GewichtLmeNetto = c.GewichtLMENetto : job.GewichtLmeBrutto = c.GewichtLMEBrutto
            job.GewichtVkNetto = c.GewichtVKNetto : job.GewichtVkBrutto = c.GewichtVKBrutto
            job.GewichtVpNetto = c.GewichtVPNetto : job.GewichtVpBrutto = c.GewichtVPBrutto
            job.Recalc()
        End Sub

    End Class

End Namespace
