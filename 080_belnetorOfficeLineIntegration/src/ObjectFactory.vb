Imports System.Reflection

Namespace belnetor.OfficeLine.Integration

    ''' <summary>
    ''' Creates an object of a class named by "AssemblyName, FullTypeName" without a compile-time
    ''' reference: the assembly is loaded by name (or from the folder of the callers), the constructor
    ''' fitting the arguments is called.
    ''' </summary>
    Public NotInheritable Class ObjectFactory

        Public Shared Function Create(assemblyAndType As String, ParamArray args As Object()) As Object
            If args IsNot Nothing AndAlso args.Length = 1 AndAlso TypeOf args(0) Is Object() Then args = DirectCast(args(0), Object())
            Dim parts = assemblyAndType.Split(New Char() {","c}, 2)
            Dim assemblyName = parts(0).Trim()
            Dim typeName = parts(1).Trim()
            Dim asm = AppDomain.CurrentDomain.GetAssemblies().FirstOrDefault(Function(a) String.Equals(a.GetName().Name, assemblyName, StringComparison.OrdinalIgnoreCase))
            If asm Is Nothing Then
                Dim file = IO.Path.Combine(IO.Path.GetDirectoryName(GetType(ObjectFactory).Assembly.Location), assemblyName & ".dll")
                asm = If(IO.File.Exists(file), Assembly.LoadFrom(file), Assembly.Load(assemblyName))
            End If
            Dim t = asm.GetType(typeName, True, True)
            Return Activator.CreateInstance(t, args)
        End Function

    End Class

End Namespace
