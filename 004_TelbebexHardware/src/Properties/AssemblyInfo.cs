using System.Runtime.CompilerServices;

[assembly: InternalsVisibleTo("TelbebexHardware.Tests")]
