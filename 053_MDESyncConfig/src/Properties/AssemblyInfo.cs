using System.Runtime.CompilerServices;

[assembly: InternalsVisibleTo("MdeSyncConfig.Tests")]
