/*
 * Returned by a LocateDelegate to pair a Neutral, Accept or Reject answer with an explanation
 * string.
 */
using System;

namespace Bentley.RalmeNo.CadSystem
{
    public interface ILocateFilterResponse
    {
        LocateFilterResponse GetLocateFilterResponse();
        String CantAcceptReason();
    }
}
