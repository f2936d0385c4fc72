using System.Runtime.CompilerServices;

// The engine's classes are internal; its host program and its tests reach them.
[assembly: InternalsVisibleTo("TorviNia")]
[assembly: InternalsVisibleTo("CsTests")]
