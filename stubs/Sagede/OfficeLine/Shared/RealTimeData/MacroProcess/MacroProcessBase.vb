' Stand-in for the ERP host SDK's macro process base (Sagede.OfficeLine.Shared.RealTimeData.MacroProcess.
' MacroProcessBase): a process the host's macro worker runs by its name for a company.
Imports Sagede.OfficeLine.Engine
Imports Sagede.Shared.RealTimeData.Common

Namespace Sagede.OfficeLine.Shared.RealTimeData.MacroProcess

    Public MustInherit Class MacroProcessBase

        ''' <summary>The alias the host runs the process by.</summary>
        Protected MustOverride ReadOnly Property Name As String
        Protected MustOverride Sub Prepare()
        Protected MustOverride Function Execute(parameters As NamedParameters, ByRef cancel As Boolean, ByRef cancelMessage As String) As NamedParameters

        ''' <summary>The company the process runs for; set by the host before Prepare.</summary>
        Public Property Mandant As Mandant

        Public ReadOnly Property ProcessName As String
            Get
                Return Name
            End Get
        End Property

        ''' <summary>The host's part: Prepare, then Execute with the parameters.</summary>
        Public Function Run(mandant As Mandant, parameters As NamedParameters, ByRef cancel As Boolean, ByRef cancelMessage As String) As NamedParameters
            Me.Mandant = mandant
            Prepare()
            Return Execute(parameters, cancel, cancelMessage)
        End Function

    End Class

End Namespace
