/*
 * Pay item identifier and its type, serialized as child elements ID and Type.
 */
using System;

namespace Signals.AECObjects
{
    public class PayItemID
    {
        public string ID { get; set; }
        public string Type { get; set; }
    }
}
