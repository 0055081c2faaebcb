' Errors of the batches, serial numbers and pallets of a position reference, and the in-memory members of
' its batches and serial numbers (the MDE table scripts hold no table for their rows).
Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Shared

Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdePositionRefPal
        Inherits MdeMeldungen

        Protected Overrides ReadOnly Property Meldungsliste As ApplicationStateInfo
            Get
                Return TryCast(Errors, ApplicationStateInfo)
            End Get
        End Property

        Public Sub ClearFehler()
            MeldungenLeeren()
        End Sub

    End Class

    Partial Public Class MdePositionRefCh
        Inherits MdeMeldungen

        Protected Overrides ReadOnly Property Meldungsliste As ApplicationStateInfo
            Get
                Return TryCast(Errors, ApplicationStateInfo)
            End Get
        End Property

        Public Sub ClearFehler()
            MeldungenLeeren()
        End Sub

        Public Function Initialize(man As Mandant) As Boolean
            Errors = New ApplicationStateInfo()
            Return True
        End Function

        Public Sub Clear()
            MdeBeleg.Leeren(Me)
            Initialize(Nothing)
        End Sub

        ''' <summary>The batch and its quantity; without onlyInfos also the keys.</summary>
        Public Sub CopyValues(source As MdePositionRefCh, onlyInfos As Boolean)
            Charge = source.Charge
            Menge = source.Menge
            If onlyInfos Then Return
            MachineID = source.MachineID
            sessionId = source.sessionId
            MdeBelID = source.MdeBelID
            MdeBelPosId = source.MdeBelPosId
            MdeBelPosChID = source.MdeBelPosChID
            ReferenzBelPosId = source.ReferenzBelPosId
            ReferenzBelPosStId = source.ReferenzBelPosStId
            AenderungsNummer = source.AenderungsNummer
        End Sub

        Public Function Equal(posRefCh As MdePositionRefCh) As Boolean
            Return posRefCh IsNot Nothing AndAlso Charge = posRefCh.Charge AndAlso Menge = posRefCh.Menge
        End Function

        ''' <summary>Puts the batch under the reference: its keys become the reference's.</summary>
        Public Sub SetParent(parent As MdePositionReferenz)
            Me.Parent = parent
            MachineID = parent.MachineID
            sessionId = parent.SessionId
            MdeBelID = parent.MdeBelID
            MdeBelPosId = parent.MdeBelPosId
            ReferenzBelPosId = parent.ReferenzBelPosId
            ReferenzBelPosStId = parent.ReferenzBelPosStId
        End Sub

        Public Sub Dispose()
            Parent = Nothing
        End Sub

    End Class

    Partial Public Class MdePositionRefSn
        Inherits MdeMeldungen

        Protected Overrides ReadOnly Property Meldungsliste As ApplicationStateInfo
            Get
                Return Errors
            End Get
        End Property

        Public Sub ClearFehler()
            MeldungenLeeren()
        End Sub

        Public Function Initialize(man As Mandant) As Boolean
            Errors = New ApplicationStateInfo()
            Return True
        End Function

        Public Sub Clear()
            MdeBeleg.Leeren(Me)
            Initialize(Nothing)
        End Sub

        ''' <summary>The serial number; without onlyInfos also the keys.</summary>
        Public Sub CopyValues(source As MdePositionRefSn, onlyInfos As Boolean)
            Seriennummer = source.Seriennummer
            If onlyInfos Then Return
            MachineID = source.MachineID
            SessionID = source.SessionID
            MdeBelID = source.MdeBelID
            MdeBelPosId = source.MdeBelPosId
            MdeBelPosSnId = source.MdeBelPosSnId
            ReferenzBelPosId = source.ReferenzBelPosId
            ReferenzBelPosStId = source.ReferenzBelPosStId
            AenderungsNummer = source.AenderungsNummer
        End Sub

        Public Function Equal(mdePosRefSn As MdePositionRefSn) As Boolean
            Return mdePosRefSn IsNot Nothing AndAlso Seriennummer = mdePosRefSn.Seriennummer
        End Function

        ''' <summary>Puts the serial number under the reference: its keys become the reference's.</summary>
        Public Sub SetParent(parent As MdePositionReferenz)
            Me.Parent = parent
            MachineID = parent.MachineID
            SessionID = parent.SessionId
            MdeBelID = parent.MdeBelID
            MdeBelPosId = parent.MdeBelPosId
            ReferenzBelPosId = parent.ReferenzBelPosId
            ReferenzBelPosStId = parent.ReferenzBelPosStId
        End Sub

        Public Sub Dispose()
            Parent = Nothing
        End Sub

    End Class

End Namespace
