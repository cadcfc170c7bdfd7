/*
 * Holds, as compile-time constants, the names of EC classes and relationship classes and one
 * localizable-strings resource root. Binders read them through using static, so the schema names
 * are spelled in one place. The ObjectStatus and ObjectStatusCategory binders compare a
 * DirectedRelationship's class name against REL_ObjectStatusCategory__ObjectStatus. The category
 * binder also passes CLASS_ObjectStatusCategory as the name of the class it creates.
 */
namespace Bentley.RalmeNo.Model.EC
    {
    /// <summary>
    /// Constants
    /// </summary>
    public class Constants
        {
        /// <summary>
        /// Each REL_ value equals its constant's name with the REL_ prefix removed. Because these
        /// are const, the strings are copied into calling assemblies at compile time, so changing a
        /// value only takes effect in code that is recompiled.
        /// </summary>
        public const string     REL_FeaturizedEntity__FeaturizedEntity_IsRepresentationOf   = @"FeaturizedEntity__FeaturizedEntity_IsRepresentationOf";
        public const string     REL_Entity__EntityExtension                                 = @"Entity__EntityExtension";
        public const string     REL_NamedEntitySetReferencing__NamedEntityReferenced        = @"NamedEntitySetReferencing__NamedEntityReferenced";
        public const string     REL_NamedEntitySetEmbedding__NamedEntityEmbedded            = @"NamedEntitySetEmbedding__NamedEntityEmbedded";
        public const string     REL_Entity__EnhancedRule_DrivingRule                        = @"Entity__EnhancedRule_DrivingRule";
        public const string     REL_Rule__Entity_MandatoryReference                         = @"Rule__Entity_MandatoryReference";
        public const string     REL_Rule__Entity_MandatoryTarget                            = @"Rule__Entity_MandatoryTarget";
        public const string     REL_Rule__Entity_Entry                                      = @"Rule__Entity_Entry";
        public const string     REL_Rule__Entity_NotMandatoryReference                      = @"Rule__Entity_NotMandatoryReference";
        public const string     REL_Rule__Entity_NotMandatoryTarget                         = @"Rule__Entity_NotMandatoryTarget";
        public const string     REL_Rule__RuleInterest_NotMandatoryReferenceForExternal     = @"Rule__RuleInterest_NotMandatoryReferenceForExternal";
        public const string     REL_RuleInterest__Entity_Referencing                        = @"RuleInterest__Entity_Referencing";
        public const string     REL_Rule__Entity_HeldEntry                                  = @"Rule__Entity_HeldEntry";
        public const string     REL_Rule__Entity_OrderedNotMandatoryReferences              = @"Rule__Entity_OrderedNotMandatoryReferences";
        public const string     REL_Rule__RuleInterest_OrderedNotMandatoryReferencesForExternal = @"Rule__RuleInterest_OrderedNotMandatoryReferencesForExternal";
        public const string     REL_EnhancedRule__CivilModel                                = @"EnhancedRule__CivilModel";
        public const string     REL_Rule__Entity_EmbeddingTarget                            = @"Rule__Entity_EmbeddingTarget";
    
        /// <summary>
        /// Component relationship names follow the same rule: the value is the constant's name
        /// without REL_.
        /// </summary>
        public const string     REL_Component__Entity_Holding                               = @"Component__Entity_Holding";
        public const string     REL_Component__Entity_Embedding                             = @"Component__Entity_Embedding";
        public const string     REL_Component__Entity_Referencing                           = @"Component__Entity_Referencing";
        public const string     REL_Component__EnhancedRule                                 = @"Component__EnhancedRule";

        /// <summary>
        /// Unlike the other constants, this value is a dotted resource root path rather than a
        /// schema class or relationship name.
        /// </summary>
        public const string     LOCALIZABLE_STRINGS_RESOURCES_ROOT                                        = @"Bentley.RalmeNo.Model.ECBinders.LocalizableStrings";

        /// <summary>
        /// The category binder passes this value as the class name to ModelLightweightClass.Create,
        /// so it has to match the schema spelling exactly.
        /// </summary>
        public const string     CLASS_ObjectStatusCategory                                  = @"ObjectStatusCategory";
        /// <summary>
        /// Both status binders compare against this value with ordinal, case-sensitive string
        /// equality. A mismatch in spelling makes their holder and list delegates return null and
        /// ignore set calls.
        /// </summary>
        public const string     REL_ObjectStatusCategory__ObjectStatus                      = @"ObjectStatusCategory__ObjectStatus";
        /// <summary>
        /// The Error, Warning and Information constants differ only in their suffix, and each value
        /// must keep that suffix distinct.
        /// </summary>
        public const string     REL_CivilModel__ObjectStatusCategory_Error                  = @"CivilModel__ObjectStatusCategory_Error";
        public const string     REL_CivilModel__DataSetModel                                = @"CivilModel__DataSetModel";
        public const string     REL_CivilModel__ObjectStatusCategory_Warning                = @"CivilModel__ObjectStatusCategory_Warning";
        public const string     REL_CivilModel__ObjectStatusCategory_Information            = @"CivilModel__ObjectStatusCategory_Information";

        /// <summary>
        /// The RootFile names follow the same rule as the relationship constants above: the value
        /// is the constant's name without REL_.
        /// </summary>
        public const string     REL_RootFile__ElementTemplate                               = @"RootFile__ElementTemplate";
        public const string     REL_RootFile__DimensionStyle                                = @"RootFile__DimensionStyle";
        public const string     REL_RootFile__DgnTextStyle                                  = @"RootFile__DgnTextStyle";
        public const string     REL_CivilModel__RootFile                                    = @"CivilModel__RootFile";

        }
    }
