' Assembly attributes: title and product name are the message box captions (My.Application.Info).
<Assembly: System.Reflection.AssemblyTitle("COM-Server deregistrieren")>
<Assembly: System.Reflection.AssemblyProduct("COM-Server deregistrieren")>
<Assembly: System.Reflection.AssemblyCompany("belnetor GmbH")>
<Assembly: System.Reflection.AssemblyVersion("1.0.0.0")>
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("ComServer.Tests")>
