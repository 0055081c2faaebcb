' A material of a production order as the host's feedback (material issue) with the stock shown beside it.
Imports Sagede.OfficeLine.Pps.RueckmeldungEngine

Public Class FertigungsauftragMaterial
    Inherits Rueckmeldung

    Public Sub New()
        MyBase.New(Nothing)
    End Sub

    Public Sub New(man As Sagede.OfficeLine.Engine.Mandant)
        MyBase.New(man)
    End Sub

    Public Property CollectionKey As Object
    Public Property Bestand As Decimal
    Public Property Bezeichnung As String = ""
    Public Property Kurzbezeichnung As String = ""
    Public Property FarbeID As Integer

    ''' <summary>The part of the quantity the stock does not cover.</summary>
    Public ReadOnly Property Fehlmenge As Decimal
        Get
            Return Math.Max(0D, Menge - Bestand)
        End Get
    End Property
End Class

Public Class FertigungsauftragMaterialCol
    Inherits List(Of FertigungsauftragMaterial)
End Class
