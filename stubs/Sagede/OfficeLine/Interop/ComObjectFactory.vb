' Stand-in for the ERP host's COM activation by ProgId: no COM here, so the host's "create the
' object registered as ProgId x" finds the .NET class whose ProgIdAttribute (or full name) is x
' among the loaded assemblies and the *.dll/*.exe files of the application folder and of the
' calling assembly's folder.
Imports System.IO
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices

Namespace Sagede.OfficeLine.Interop

    Public NotInheritable Class ComObjectFactory

        Private Shared Function Matches(t As Type, progId As String) As Boolean
            If String.Equals(t.FullName, progId, StringComparison.OrdinalIgnoreCase) Then Return True
            Dim attribute = t.GetCustomAttributes(GetType(ProgIdAttribute), False).OfType(Of ProgIdAttribute)().FirstOrDefault()
            Return attribute IsNot Nothing AndAlso String.Equals(attribute.Value, progId, StringComparison.OrdinalIgnoreCase)
        End Function

        Private Shared Function Find(assemblies As IEnumerable(Of Assembly), progId As String) As Type
            For Each a In assemblies
                Dim types As Type()
                Try
                    types = a.GetTypes()
                Catch ex As ReflectionTypeLoadException
                    types = ex.Types.Where(Function(t) t IsNot Nothing).ToArray()
                End Try
                Dim found = types.FirstOrDefault(Function(t) t.IsClass AndAlso Not t.IsAbstract AndAlso Matches(t, progId))
                If found IsNot Nothing Then Return found
            Next
            Return Nothing
        End Function

        ''' <summary>A new object of the class registered as progId; throws when no class fits.</summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Shared Function CreateObject(progId As String) As Object
            Dim found = Find(AppDomain.CurrentDomain.GetAssemblies(), progId)
            If found Is Nothing Then
                Dim folders = {AppDomain.CurrentDomain.BaseDirectory, Path.GetDirectoryName(Assembly.GetCallingAssembly().Location)}.Distinct()
                Dim loaded = AppDomain.CurrentDomain.GetAssemblies().Where(Function(a) Not a.IsDynamic).Select(Function(a) a.GetName().Name).ToList()
                Dim files = folders.SelectMany(Function(folder) Directory.GetFiles(folder, "*.dll").Concat(Directory.GetFiles(folder, "*.exe"))).Where(Function(f) Not loaded.Contains(Path.GetFileNameWithoutExtension(f)))
                Dim candidates As New List(Of Assembly)
                For Each f In files
                    Try
                        candidates.Add(Assembly.LoadFrom(f))
                    Catch ex As BadImageFormatException
                    End Try
                Next
                found = Find(candidates, progId)
            End If
            If found Is Nothing Then Throw New COMException("ActiveX component can't create object: " & progId)
            Return Activator.CreateInstance(found)
        End Function

    End Class

End Namespace
