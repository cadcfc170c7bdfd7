/*
 * Defines an embedded EC schema for storing presentation rule sets, plus one supplemental rule set
 * in XML, and writes both to a repository. PresentationRuleSetSchema parses the schema XML on
 * first access and caches the result in a static field that every caller shares.
 * PersistPresentationRuleSet returns early if the repository already holds an exact match for the
 * schema. Otherwise it imports the schema and looks up the imported class through the connection's
 * schema context. It then fills one instance with the civil rule set XML and its identifying
 * values and commits that instance in a change set. Because only the schema is checked, the
 * instance is written only on the call that imports the schema.
 */
using Bentley.EC.Persistence;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.XML;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects;
using Bentley.ECSystem.Repository;

namespace Bentley.RalmeNo.Objects
    {
    public static class CivilRuleSetManager
       {
       /// <summary>
       /// These names must match the class and ECProperty names declared in RULESET_SCHEMA, because
       /// PersistPresentationRuleSet looks up the class and its properties by these strings.
       /// </summary>
       const string RULESET_ECCLASS_NAME = "PresentationRuleSetDefinition";
       const string RULESET_PROPERTY_ID = "RuleSetID";
       const string RULESET_PROPERTY_VERSION_MAJOR = "VersionMajor";
       const string RULESET_PROPERTY_VERSION_MINOR = "VersionMinor";
       const string RULESET_PROPERTY_SUPPLEMENTAL= "IsSupplemental";
       const string RULESET_PROPERTY_SUPPLEMENTATION_PURPOSE = "SupplementationPurpose";
       const string RULESET_PROPERTY_CONTENTS = "Contents";

       /// <summary>
       /// ECSchema that serves as the presentation ruleset store.
       /// </summary>
       private const string RULESET_SCHEMA = @"<?xml version=""1.0"" encoding=""utf-16""?>
    <ECSchema schemaName=""PresentationRuleSet"" nameSpacePrefix=""PRS"" version=""1.0"" description=""Presentation Rule Set Locater Schema"" xmlns=""http://www.bentley.com/schemas/Bentley.ECXML.2.0"">
        <ECSchemaReference name=""Bentley_Standard_CustomAttributes"" version=""01.00"" prefix=""bsca"" />
        <ECSchemaReference name=""EditorCustomAttributes"" version=""01.00"" prefix=""beca"" />

        <ECCustomAttributes>
            <DisplayOptions xmlns=""Bentley_Standard_CustomAttributes.01.00"">
                <Hidden>True</Hidden>
            </DisplayOptions>
            <ItemsSchemaIdentifier xmlns=""Bentley_Standard_CustomAttributes.01.13"">
                <IsItemsSchema>False</IsItemsSchema>
            </ItemsSchemaIdentifier>
        </ECCustomAttributes>

        <ECClass typeName=""PresentationRuleSetDefinition"" displayLabel=""Presentation Rule Set Definition"" isDomainClass=""True"">
            <ECProperty propertyName=""RuleSetID"" typeName=""string"" />
            <ECProperty propertyName=""VersionMajor"" typeName=""int"" />
            <ECProperty propertyName=""VersionMinor"" typeName=""int"" />
            <ECProperty propertyName=""IsSupplemental"" typeName=""boolean"" />
            <ECProperty propertyName=""SupplementationPurpose"" typeName=""string"" />
            <ECProperty propertyName=""Contents"" typeName=""string"" />
            <ECCustomAttributes>
                <DisplayOptions xmlns=""Bentley_Standard_CustomAttributes.01.00"">
                    <Hidden>True</Hidden>
                </DisplayOptions>
            </ECCustomAttributes>
        </ECClass>
    </ECSchema>";

       /// <summary>
       /// Ruleset to send Civil-specific items, to be displayed when selecting an ECInstance
       /// is selected. This includes plan objects and alignments
       /// </summary>
       private const string RULESET_CIVIL_ITEMS = @"<?xml version=""1.0"" encoding=""utf-8""?>
     <PresentationRuleSet
       RuleSetId=""Items""
       IsSupplemental=""true""
       SupplementationPurpose=""CivilSpecificRules""
       xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance\""
       xsi:noNamespaceSchemaLocation=""PresentationRuleSetSchema.xsd"">
       <!--This will show properties of all ECXAttributes and element properties that are on the same element as selected item-->
       <ContentRule Priority=""2000"">
           <SelectedNodeInstances AcceptableSchemaName=""CivilSchema_iModel"" Priority=""2000"">
               <RelatedProperties RelationshipClassNames=""DgnContentRelationshipSchema:OnSameElement"" RequiredDirection=""Forward"" />
           </SelectedNodeInstances>
       </ContentRule>
     </PresentationRuleSet>";

       /// <summary>
       /// Holds the parsed schema, which stays null until the first read of
       /// PresentationRuleSetSchema.
       /// </summary>
       private static IECSchema s_schema;
       public static IECSchema PresentationRuleSetSchema
           {
           get 
               {
               // Only the first read parses the XML; each later read returns the same cached
               // schema object.
               if (null == s_schema)
                   s_schema = new ECSchemaXmlStringReader(RULESET_SCHEMA).Deserialize();
               return s_schema;
               }
           }

       #region Civil RuleSet Persistence

       public static void PersistPresentationRuleSet(Bentley.ECSystem.Repository.RepositoryConnection connection)
           {
           // A schema with the same name under an exact match counts as already persisted; no
           // lookup is made for the rule set instance itself.
           if (null != PersistenceServiceFactory.GetService().LocateSchema(connection, PresentationRuleSetSchema.Name, Bentley.ECObjects.Schema.SchemaMatchType.Exact))
               return; // no need to persist.. already persisted.

           // The schema is imported under the ECPlugin id of the connection's repository.
           PersistenceServiceFactory.GetService().ImportSchema(connection, connection.RepositoryIdentifier.ECPluginID, PresentationRuleSetSchema);
           // The class is taken from the schema located through the connection's schema context,
           // not from the cached in-memory schema, and the new instance is created from that
           // class.
           IECInstance instance = Bentley.ECObjects.ECObjects.LocateSchema(PresentationRuleSetSchema.FullName, Bentley.ECObjects.Schema.SchemaMatchType.Exact, null,
                                                         PersistenceServiceFactory.GetService().GetSchemaContext(connection))[RULESET_ECCLASS_NAME].CreateInstance();
           // These values repeat the root attributes of RULESET_CIVIL_ITEMS: RuleSetId "Items",
           // IsSupplemental true and SupplementationPurpose "CivilSpecificRules". Version 1.0 is
           // recorded only here.
           instance[RULESET_PROPERTY_ID].StringValue = "Items";
           instance[RULESET_PROPERTY_VERSION_MAJOR].IntValue = 1;
           instance[RULESET_PROPERTY_VERSION_MINOR].IntValue = 0;
           instance[RULESET_PROPERTY_SUPPLEMENTAL].NativeValue = true;
           instance[RULESET_PROPERTY_SUPPLEMENTATION_PURPOSE].StringValue = "CivilSpecificRules";
           // The whole rule set XML is stored as one string value in Contents.
           instance[RULESET_PROPERTY_CONTENTS].StringValue = RULESET_CIVIL_ITEMS;
           // The using block disposes the change set once the commit call returns or throws.
           using (ChangeSet changeSet = new ChangeSet(true))
               {
               // Marking the instance New makes the commit add it as a new instance in the
               // repository.
               changeSet.Add(instance, ChangeSetElementState.New);
               PersistenceServiceFactory.GetService().CommitChangeSet(connection, changeSet);
               }
           }

       #endregion
       }
    }
