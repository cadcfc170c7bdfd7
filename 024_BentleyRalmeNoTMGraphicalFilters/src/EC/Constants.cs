/*
 * Holds the string names that the binders pass when they create their lightweight classes, plus
 * one relationship name. The class is sealed and has a private constructor, so it is never
 * instantiated and only supplies these constants.
 */
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Lightweight;

namespace Bentley.RalmeNo.TMGraphicalFiltersModel.EC
{
    public sealed class Constants 
    {
        public const string CLASS_DTMFilterGroupNameSet              = "DTMFilterGroupNameSet";
        public const string CLASS_DTMFilterNameSet                   = "DTMFilterNameSet";
        public const string CLASS_DTMFilterGroupModel                = "DTMFilterGroupModel";
        public const string CLASS_DTMFilterModel                     = "DTMFilterModel";
        public const string CLASS_DTMFilterGroup                     = "DTMFilterGroup";
        public const string CLASS_DTMFilter                          = "DTMFilter";
        internal const string REL_DTMFilterGroup__InterpolationFilter = "DTMFilterGroup__InterpolationFilter";

        private Constants() 
        {
        }
    }
}
