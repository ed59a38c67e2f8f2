using System.Runtime.CompilerServices;

// GarleTix's form drives the internal FingerPrintManager; the C# tests check its states.
[assembly: InternalsVisibleTo("GarleTix")]
[assembly: InternalsVisibleTo("CSTests")]
