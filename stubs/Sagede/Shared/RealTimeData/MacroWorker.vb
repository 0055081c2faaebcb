' Stand-in for the ERP host's macro worker (runs a macro process by its alias name): finds the
' MacroProcessBase class of that name among the loaded assemblies and the *.dll of the application
' folder and of the calling assembly's folder.
Imports System.IO
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Shared.RealTimeData.MacroProcess
Imports Sagede.Shared.RealTimeData.Common

Namespace Sagede.Shared.RealTimeData

    Public NotInheritable Class MacroWorker

        Private Shared Function Processes(assemblies As IEnumerable(Of Assembly)) As IEnumerable(Of MacroProcessBase)
            Dim found As New List(Of MacroProcessBase)
            For Each a In assemblies
                Dim types As Type()
                Try
                    types = a.GetTypes()
                Catch ex As ReflectionTypeLoadException
                    types = ex.Types.Where(Function(t) t IsNot Nothing).ToArray()
                End Try
                For Each t In types.Where(Function(x) x.IsClass AndAlso Not x.IsAbstract AndAlso GetType(MacroProcessBase).IsAssignableFrom(x))
                    found.Add(CType(Activator.CreateInstance(t), MacroProcessBase))
                Next
            Next
            Return found
        End Function

        ''' <summary>Runs the process named processName; throws when no process has that name.</summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Shared Function Execute(mandant As Mandant, processName As String, parameters As NamedParameters, ByRef cancel As Boolean, ByRef cancelMessage As String) As NamedParameters
            Dim process = Processes(AppDomain.CurrentDomain.GetAssemblies()).FirstOrDefault(Function(p) p.ProcessName = processName)
            If process Is Nothing Then
                Dim loaded = AppDomain.CurrentDomain.GetAssemblies().Where(Function(a) Not a.IsDynamic).Select(Function(a) a.GetName().Name).ToList()
                Dim candidates As New List(Of Assembly)
                Dim folders = {AppDomain.CurrentDomain.BaseDirectory, Path.GetDirectoryName(Assembly.GetCallingAssembly().Location)}.Distinct()
                For Each f In folders.SelectMany(Function(folder) Directory.GetFiles(folder, "*.dll")).Where(Function(x) Not loaded.Contains(Path.GetFileNameWithoutExtension(x)))
                    Try
                        candidates.Add(Assembly.LoadFrom(f))
                    Catch ex As BadImageFormatException
                    End Try
                Next
                process = Processes(candidates).FirstOrDefault(Function(p) p.ProcessName = processName)
            End If
            If process Is Nothing Then Throw New InvalidOperationException("Macro process not found: " & processName)
            Return process.Run(mandant, parameters, cancel, cancelMessage)
        End Function

    End Class

End Namespace
