/*
 * Holds the ID and Type child elements of a PayItemID element.
 */
using System;

namespace Common.AECObjects
{
    public class PayItemID
    {
        public string ID { get; set; }
        public string Type { get; set; }
    }
}
