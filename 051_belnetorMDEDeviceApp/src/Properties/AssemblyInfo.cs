using System.Runtime.CompilerServices;

// The device app's tests call its internal classes (ActivityLog, CustomCertificatePolicy).
[assembly: InternalsVisibleTo("MdeDevice.Tests")]
