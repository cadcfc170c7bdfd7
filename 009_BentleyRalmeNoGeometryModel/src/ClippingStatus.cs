/*
 * Status codes: SUCCESS is zero and ERROR is the single bit 0x8000.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    public enum ClippingStatus
    {
        SUCCESS = 0,
        ERROR = 0x8000
    }
}
