Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Shared
Imports Sagede.OfficeLine.Wawi.Basic
Imports belnetor.Sage100.Wawi.Chargenkosten.Configuration
Imports belnetor.Sage100.Wawi.Chargenkosten.DataAccess
Imports belnetor.Sage100.Wawi.Chargenkosten.Entities
Imports belnetor.Sage100.Wawi.Chargenkosten.Helper

Namespace belnetor.Sage100.Wawi.Chargenkosten.Logic

    ''' <summary>Batch costs: reading them, manual costs, and recomputing the costs of production orders and purchases.</summary>
    Public Class ChargenKostenManager

        Private ReadOnly _mandant As Mandant

        Public Sub New(man As Mandant)
            _mandant = man
            PpsKostenManager = New AuftragKostenManager(man, New KostenConfig(man), Message)
        End Sub

        Public ReadOnly Property Errors As New ApplicationStateInfo
        Public ReadOnly Property Message As New Message
        ''' <summary>The production order costing that Execute runs.</summary>
        Public ReadOnly Property PpsKostenManager As AuftragKostenManager

        Public Function GetChargeKosten(artikel As String, auspraegungId As Integer, charge As String) As RmKosten
            Return PpsKostenManager.GetChargeKosten(artikel, auspraegungId, charge)
        End Function

        ''' <summary>
        ''' Stores the batch's manual cost per unit (KostenManuell; the computed cost when none is given) or, on reset,
        ''' drops it so the computed cost counts again. A failure goes to Errors.
        ''' </summary>
        Public Sub SetKostenManuell(item As RmKosten, reset As Boolean, silent As Boolean)
            Try
                If reset Then
                    item.IstKostenManuell = False
                    item.KostenManuell = Nothing
                    item.KostenDifferenz = Nothing
                Else
                    item.IstKostenManuell = True
                    If Not item.KostenManuell.HasValue Then item.KostenManuell = item.Preis.GetValueOrDefault
                    item.KostenDifferenz = item.KostenManuell.Value - item.Preis.GetValueOrDefault
                End If
                ChargenKostenData.SaveKosten(_mandant, item)
            Catch ex As Exception
                Errors.AppendError(25400, ex.Message)
            End Try
        End Sub

        ''' <summary>Costs the orders given to PpsKostenManager and stores their batches' costs. A failure goes to Errors.</summary>
        Public Sub Execute(silent As Boolean)
            Try
                PpsKostenManager.CalculateAuftrage(silent)
                PpsKostenManager.SaveCalculations(silent)
            Catch ex As Exception
                Errors.AppendError(25401, ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Recomputes the batch costs the options ask for: of the purchase lines with a batch (a manual cost is kept)
        ''' and/or of the production orders. Returns how many batches and orders were recomputed.
        ''' </summary>
        Public Shared Function RecalcKostenPps(man As Mandant, options As RecalcOptions, silent As Boolean) As Integer
            Dim anzahl = 0
            If options.RecalcChargenkostenEinkauf Then
                For Each k In ChargenKostenData.ReadEinkaufChargen(man, options)
                    If options.NurChargenMitBestand AndAlso ChargenKostenData.ReadBestand(man, k.Artikelnummer, k.AuspraegungId, k.Charge) = 0D Then Continue For
                    Dim alt = ChargenKostenData.ReadKosten(man, k.Artikelnummer, k.AuspraegungId, k.Charge)
                    If alt IsNot Nothing AndAlso alt.IstKostenManuell.GetValueOrDefault Then
                        k.IstKostenManuell = True
                        k.KostenManuell = alt.KostenManuell
                    End If
                    k.KostenMaterial = Math.Round(k.Menge * k.Preis.Value, 2)
                    k.KostenGesamt = k.KostenMaterial
                    ChargenKostenData.SaveKosten(man, k)
                    anzahl += 1
                Next
            End If
            If options.RecalcChargenkostenPps Then
                Dim manager As New AuftragKostenManager(man, New KostenConfig(man), If(silent, Nothing, New Message)) With {.CalcChargenMitBestandOnly = options.NurChargenMitBestand}
                For Each id In ChargenKostenData.ReadFertigungsauftraege(man, options)
                    manager.InitAuftrag(id)
                Next
                manager.CalculateAuftrage(silent)
                manager.SaveCalculations(silent)
                anzahl += manager.AuftraegeKosten.Count
            End If
            Return anzahl
        End Function

    End Class

End Namespace
