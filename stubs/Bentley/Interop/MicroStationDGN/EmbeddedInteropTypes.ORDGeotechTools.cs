// The geotechnical add-in (194, assembly ORDGeotechTools) sees the host's COM element interfaces kept internal to the
// stand-in, as it saw the host's embedded interop types.
using System.Runtime.CompilerServices;

[assembly: InternalsVisibleTo("ORDGeotechTools")]
