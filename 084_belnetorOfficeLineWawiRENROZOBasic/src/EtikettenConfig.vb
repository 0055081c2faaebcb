' Own package belnetor.OfficeLine.Wawi.RENROZO.Basic: the label configuration of an article (for all
' customers or one account): labels and printers, packing scheme, units, batch and best-before rules.
Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Shared
Imports belnetor.OfficeLine.Integration.Paletten

Namespace belnetor.OfficeLine.Wawi.RENROZO.Basic

    Partial Public Class EtikettenConfig

        Public Property Mandant As Short
        Public Property Ladungstraeger As ILadungstraeger
        ''' <summary>The layer separators (a list of the pallet engine's carriers).</summary>
        Public Property Lagentrenner As IEnumerable

        Public ReadOnly Property MitChargen As Boolean
            Get
                Return Chargenpflicht <> 0
            End Get
        End Property

        Public ReadOnly Property MitSeriennummern As Boolean
            Get
                Return Nachweispflicht <> 0
            End Get
        End Property

        ''' <summary>The short name of the picking bin (host table KHKLagerplaetze); "" without one.</summary>
        Public Function PickPlatz(mandant As Mandant) As String
            If PickPlatzID = 0 Then Return ""
            Dim cmd = mandant.MainDevice.GenericConnection.CreateSqlStringCommand("SELECT Kurzbezeichnung FROM KHKLagerplaetze WHERE Mandant = @Mandant AND PlatzID = @PlatzID")
            cmd.AppendInParameter("Mandant", GetType(Short), mandant.Id)
            cmd.AppendInParameter("PlatzID", GetType(Integer), PickPlatzID)
            Return Sagede.Core.Tools.ConversionHelper.ToString(cmd.ExecuteScalar())
        End Function

        ''' <summary>A pallet label needs a report and a count of at least one.</summary>
        Public Function ValidatePalettenEtikett(errors As ApplicationStateInfo) As Boolean
            Dim ok = Not String.IsNullOrEmpty(PalettenetikettName) AndAlso PalettenetikettAnzahl > 0
            If Not ok AndAlso errors IsNot Nothing Then errors.AppendError(7001, "Kein Palettenetikett für Artikel " & Artikelnummer & " hinterlegt")
            Return ok
        End Function

        Public Function Clone() As EtikettenConfig
            Return DirectCast(MemberwiseClone(), EtikettenConfig)
        End Function

        ''' <summary>Same values in every plain property.</summary>
        Public Overloads Function Equals(other As EtikettenConfig) As Boolean
            If other Is Nothing Then Return False
            For Each p In Werte()
                If Not Object.Equals(p.GetValue(Me, Nothing), p.GetValue(other, Nothing)) Then Return False
            Next
            Return True
        End Function

        ''' <summary>The plain (stored) properties: text, numbers, flags and dates that can be written.</summary>
        Public Shared Function Werte() As IEnumerable(Of Reflection.PropertyInfo)
            Return GetType(EtikettenConfig).GetProperties().Where(Function(p) p.CanWrite AndAlso p.GetIndexParameters().Length = 0 AndAlso (p.PropertyType.IsPrimitive OrElse p.PropertyType Is GetType(String) OrElse p.PropertyType Is GetType(Decimal) OrElse p.PropertyType Is GetType(Date) OrElse p.PropertyType.IsEnum))
        End Function

    End Class

End Namespace
