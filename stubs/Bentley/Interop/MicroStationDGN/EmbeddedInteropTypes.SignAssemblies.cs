// The sign-assembly add-in (099, assembly BraviLia) sees the host's COM element interfaces kept internal to the
// stand-in, as it saw its own embedded interop copies.
using System.Runtime.CompilerServices;

[assembly: InternalsVisibleTo("BraviLia")]
