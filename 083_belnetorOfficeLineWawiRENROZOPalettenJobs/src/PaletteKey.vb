' Own package belnetor.OfficeLine.Wawi.RENROZO.Paletten.Jobs: keys (NVE and year) of pallets, the
' event a label job raises for each pallet it created, and the job's enumerations.
Namespace belnetor.OfficeLine.Wawi.RENROZO.Paletten.Jobs

    Public Class PaletteKey
        Public Sub New(versandeinheit As String, belegJahr As Short)
            Me.Versandeinheit = versandeinheit
            Me.BelegJahr = belegJahr
        End Sub
        Public ReadOnly Property Versandeinheit As String
        Public ReadOnly Property BelegJahr As Short
        Public Overrides Function ToString() As String
            Return Versandeinheit & "/" & BelegJahr
        End Function
    End Class

    Public Class PalettenKeys
        Inherits List(Of PaletteKey)

        Default Public Overloads ReadOnly Property Item(key As String) As PaletteKey
            Get
                Return Me.FirstOrDefault(Function(k) k.ToString() = key OrElse k.Versandeinheit = key)
            End Get
        End Property
    End Class

    Public Class PaletteCreatedEventArgs
        Inherits EventArgs
        Public Sub New(versandeinheit As String, belegJahr As Short)
            Me.Versandeinheit = versandeinheit
            Me.BelegJahr = belegJahr
        End Sub
        Public ReadOnly Property Versandeinheit As String
        Public ReadOnly Property BelegJahr As Short
    End Class

    ''' <summary>Modes and states of label jobs.</summary>
    Public Class EtikettenEnum
        Public Enum AssistModes
            Artikel = 0
            Beleg = 1
            Fertigungsauftrag = 2
            Lager = 3
        End Enum
    End Class

End Namespace
