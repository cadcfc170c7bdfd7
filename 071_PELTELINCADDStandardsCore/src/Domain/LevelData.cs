/*
 * Holds a level's descriptive and display settings as settable properties, and ConnectLevelData
 * and MsLevelData inherit all of them and add a level number. The using directive supplies
 * DateTime for the inactive and last-modified dates, which stay DateTime.MinValue until set.
 */
using System;

namespace PELTELIN.CADD.Standards.Core.Domain
{
    public class LevelData
    {
        public virtual string LevelName { get; set; }
        public virtual string Description { get; set; }
        public virtual string SubGroup { get; set; }
        public virtual bool IsByLevelColor { get; set; }
        public virtual bool IsByLevelWeight { get; set; }
        public virtual bool IsByLevelLineStyle { get; set; }
        public virtual int Transparency { get; set; }
        public virtual bool Plot { get; set; }
        public virtual bool Inactive { get; set; }
        public virtual DateTime InactiveDate { get; set; }
        public virtual DateTime LastModifiedDate { get; set; }
    }
}
