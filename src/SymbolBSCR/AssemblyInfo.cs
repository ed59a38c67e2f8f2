using System.Runtime.CompilerServices;

// 011's form drives the internal FingerPrintManager; the C# tests check its states.
[assembly: InternalsVisibleTo("GarleTix")]
[assembly: InternalsVisibleTo("CSTests")]
