' Stand-in for the ERP host SDK's document helpers (Sagede.OfficeLine.Wawi.BelegBasic): the quantity
' kind of a line and removing a document's accounting entries.
Namespace Sagede.OfficeLine.Wawi.BelegBasic

    Public Enum ArtikelMengenart
        Basismengeneinheit = 0
        Verkaufsmengeneinheit = 1
        Einkaufsmengeneinheit = 2
    End Enum

    Public NotInheritable Class BelegFunctions

        ''' <summary>
        ''' Removes the accounting entries of a document. The stand-in keeps no accounting entries of
        ''' documents, so there is nothing to remove.
        ''' </summary>
        Public Shared Sub DeleteReweBeleg(mandant As Sagede.OfficeLine.Engine.Mandant, erfassungsart As OLAbfITool90.AbfErfassungsart, belId As Integer, fibuHandle As Integer,
                                          wareneinsatz As Integer, warenbestand As Integer, verrechneteAnzahlung As Integer, varOhneLeistungFremdwaehrung As Integer,
                                          verrechneteAnzahlungOhneLeistung As Integer, meldung As Boolean)
        End Sub

    End Class

End Namespace
