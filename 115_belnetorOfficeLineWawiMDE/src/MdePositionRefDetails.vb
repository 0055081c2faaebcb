' Errors of the batches, serial numbers and pallets of a position reference, the in-memory members of its
' batches and serial numbers, and the key of their rows (abaMdeBelegePositionenReferenzCh/SN in 053's
' abaMdeGeraetDaten.sql, as the handheld app 051 writes them).
Imports Sagede.OfficeLine.Data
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

        ''' <summary>The company given to Initialize; without it that of the reference (Parent) serves.</summary>
        Private _mandant As Mandant

        Public Function Initialize(man As Mandant) As Boolean
            _mandant = man
            Errors = New ApplicationStateInfo()
            Return True
        End Function

        ''' <summary>All values back to empty; the company stays.</summary>
        Public Sub Clear()
            MdeBeleg.Leeren(Me)
            Initialize(_mandant)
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

        ''' <summary>The company given to Initialize; without it that of the reference (Parent) serves.</summary>
        Private _mandant As Mandant

        Public Function Initialize(man As Mandant) As Boolean
            _mandant = man
            Errors = New ApplicationStateInfo()
            Return True
        End Function

        ''' <summary>All values back to empty; the company stays.</summary>
        Public Sub Clear()
            MdeBeleg.Leeren(Me)
            Initialize(_mandant)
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

    ''' <summary>The rows of a reference's batches and serial numbers: keys of the MDE position and the row's number (@Nr).</summary>
    Friend NotInheritable Class MdePositionRefDetail

        Friend Shared Function KeyClause(nrSpalte As String) As String
            Return " WHERE Mandant = @Mandant AND MachineID = @MachineID AND SessionID = @SessionID AND MdeBelID = @MdeBelID AND MdeBelPosID = @MdeBelPosID AND " & nrSpalte & " = @Nr"
        End Function

        ''' <summary>A command with the keys and, for a save, the line referred to (@RefPos, @RefPosSt); the company is man, else that of the reference.</summary>
        Friend Shared Function Befehl(man As Mandant, parent As MdePositionReferenz, sql As String, machineID As String, sessionID As Integer, mdeBelID As Object, mdeBelPosID As Integer, nr As Integer,
                                      Optional referenzBelPosID As Integer = 0, Optional referenzBelPosStID As Integer = 0) As IGenericCommand
            Dim cmd = MdeBeleg.Schluessel(If(man, parent?.Mandant), sql, machineID, sessionID, CLng(mdeBelID))
            cmd.AppendInParameter("MdeBelPosID", GetType(Integer), mdeBelPosID)
            cmd.AppendInParameter("Nr", GetType(Integer), nr)
            cmd.AppendInParameter("RefPos", GetType(Integer), referenzBelPosID)
            cmd.AppendInParameter("RefPosSt", GetType(Integer), referenzBelPosStID)
            Return cmd
        End Function

        ''' <summary>A reader on the row; Nothing (and an error) when there is none.</summary>
        Friend Shared Function Lesen(man As Mandant, parent As MdePositionReferenz, tabelle As String, nrSpalte As String, machineID As String, sessionID As Integer, mdeBelID As Object, mdeBelPosID As Integer, nr As Integer, errors As ApplicationStateInfo) As IGenericReader
            Dim r = Befehl(man, parent, "SELECT * FROM " & tabelle & KeyClause(nrSpalte), machineID, sessionID, mdeBelID, mdeBelPosID, nr).ExecuteReader()
            If r.Read() Then Return r
            r.Dispose()
            errors.AppendError(1, tabelle & " " & machineID & "/" & sessionID & "/" & CStr(mdeBelID) & "/" & mdeBelPosID & "/" & nr & " nicht gefunden")
            Return Nothing
        End Function

    End Class

End Namespace
