' Stand-in for the ERP host SDK's production feedback (Sagede.OfficeLine.Pps.RueckmeldungEngine.Rueckmeldung):
' holds its values only.
Imports Sagede.OfficeLine.Shared

Namespace Sagede.OfficeLine.Pps.RueckmeldungEngine

    Public Class Rueckmeldung
        Public Sub New(mandant As Sagede.OfficeLine.Engine.Mandant)
            Me.Mandant = mandant
        End Sub
        Public ReadOnly Property Mandant As Sagede.OfficeLine.Engine.Mandant
        ''' <summary>The feedback id; 0 until the host saved it.</summary>
        Public Property Handle As Integer
        ''' <summary>Kind of feedback (finished quantity, material issue, ...).</summary>
        Public Property RueckmeldungTyp As Short
        Public Property FaBelID As Integer
        Public Property Artikelnummer As String = ""
        Public Property AuspraegungId As Integer
        Public Property Menge As Decimal
        Public Property LagerPositionen As New Sagede.OfficeLine.Wawi.LagerEngine.LagerPositionCollection
        Public ReadOnly Property Errors As New ApplicationStateInfo
    End Class

End Namespace
