/*
 * Wraps a "Label" item type in the "Signals" item type library, which stores an element id and a
 * border style on an element as string properties. CreateItemType builds the type, a BorderStyle
 * pick list and both properties once per file. Attach then puts the item on an element and fills
 * in its values. The static members link a Signal instance to a Label instance through a
 * one-to-one SignalToLabel relationship class, which is created in the library schema on first
 * use. Query collects the elements of the active model whose label wrapper is valid.
 */
using System;
using System.Collections.Generic;
using Bentley.DgnPlatformNET.DgnEC;
using Bentley.DgnPlatformNET;
using Bentley.MstnPlatformNET;
using Bentley.DgnPlatformNET.Elements;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;

namespace Signals
{
    internal class LabelItemType : BaseItemType
    {
        public override string LibraryName { get; set; } = "Signals";
        public override string TypeName { get; set; } = "Label";

        public LabelItemType() { }
        public LabelItemType(Element element) : base(element) { }
        public LabelItemType(Bentley.Interop.MicroStationDGN.Element element) : base(element) { }

        public ElementId Id
        {
            get
            {
                // The value is stored as text: an empty value reads back as a default ElementId,
                // and a non-numeric value makes Int64.Parse throw FormatException.
                string value = GetPropertyValue("Id");
                if (string.IsNullOrEmpty(value))
                    return new ElementId();
                // Parses as Int64 to match the 64-bit ElementId.
                return (ElementId)Int64.Parse(value);
            }
            set
            {
                SetPropertyValue("Id", value.ToString());
            }
        }
        public BorderStyle BorderStyle
        {
            get
            {
                string value = GetPropertyValue("BorderStyle");
                if (string.IsNullOrEmpty(value))
                    return BorderStyle.None;

                // A stored name that is not a dictionary key makes the indexer throw
                // KeyNotFoundException.
                return BorderStyleNames[value];
            }
            set
            {
                // This is a reverse lookup from enum to stored name, so BorderStyle.Rectangle is
                // written as "Rectangle"; a value missing from the dictionary writes nothing.
                foreach (var item in BorderStyleNames.Keys)
                {
                    if (BorderStyleNames[item] == value)
                    {
                        SetPropertyValue("BorderStyle", item);
                        break;
                    }
                }
            }
        }
        /// <summary>
        /// The keys also serve as the pick list entries, so the stored strings and the pick list
        /// offer the same names.
        /// </summary>
        static Dictionary<string, BorderStyle> BorderStyleNames = new Dictionary<string, BorderStyle>
        {
            { "None", BorderStyle.None },
            { "Oval", BorderStyle.Oval },
            { "Rectangle", BorderStyle.Rectangle },
        };
        public override void CreateItemType()
        {
            ItemTypeLibrary itemTypeLibrary = null;
            // The library is found or created in the active file and disposed when the using block
            // ends.
            using (itemTypeLibrary = ItemTypeLibrary.FindByName(LibraryName, Session.Instance.GetActiveDgnFile()))
            {
                if (itemTypeLibrary == null)
                    itemTypeLibrary = ItemTypeLibrary.Create(LibraryName, Session.Instance.GetActiveDgnFile());

                if (itemTypeLibrary == null)
                    return;

                ItemType itemType = itemTypeLibrary.GetItemTypeByName(TypeName);
                // An existing Label type ends the method, so the pick list and properties are
                // built only the first time.
                if (itemType != null)
                    return;

                itemType = itemTypeLibrary.AddItemType(TypeName);
                if (itemType == null)
                    return;

                // The bare type is written before the pick list and properties are added, and
                // written again after them.
                itemTypeLibrary.Write();

                try
                {
                    PickListLibrary pickListLib = PickListLibrary.Create();
                    PickList borderStylePickList = pickListLib.AddPickList("BorderStyle", Session.Instance.GetActiveDgnFile());
                    foreach (var item in BorderStyleNames.Keys)
                    {
                        borderStylePickList.AddValue(item);
                    }

                    // must save back to library for changes to pick list libraries to take effect. 
                    PickListLibrary.SavePickListLibToDgn(Session.Instance.GetActiveDgnFile(), pickListLib, false);

                    // Add properties to the item type.
                    AddStringProperty(itemType, "Id", "", "");
                    // The BorderStyle property is given "Oval" and the name of the pick list built
                    // above.
                    AddStringProperty(itemType, "BorderStyle", "Oval", "BorderStyle");
                    itemTypeLibrary.Write();
                }
                catch (Exception e)
                {
                    // A failure while adding the pick list or properties is logged and leaves the
                    // type written without them.
                    Common.LogUtility.LogEx(e);
                }
            }
        }
        public void Attach(ElementId id, BorderStyle borderStyle)
        {
            // The base Attach sets IsValid, and the values are set only when it reports success.
            Attach();
            if (!IsValid)
                return;

            Id = id;
            BorderStyle = borderStyle;
        }
        public static void CreateSignalToLabelRelationship(IECInstance source, IECInstance target)
        {
            IECRelationshipClass relationshipClass = GetSignalToLabelRelationshipClass();

            // A null class, which comes from a failed schema update, means no relationship is
            // created.
            if (relationshipClass == null)
                return;

            IECRelationshipInstance relationshipInstance = (IECRelationshipInstance)((IECClass)relationshipClass).CreateInstance();

            relationshipInstance.Source = source;
            relationshipInstance.Target = target;

            // The enabler for the active file writes the relationship instance onto the element.
            DgnECRelationshipEnabler relationshipEnabler = DgnECManager.Manager.ObtainDgnECRelationshipEnabler(Session.Instance.GetActiveDgnFile(), relationshipClass);
            relationshipEnabler.CreateRelationshipOnElement(relationshipInstance);
        }
        private static IECRelationshipClass GetSignalToLabelRelationshipClass()
        {
            ItemTypeLibrary itemTypelib = ItemTypeLibrary.FindByName("Signals", Session.Instance.GetActiveDgnFile());
            IECSchema schema = itemTypelib.ECSchema;

            // The class is reused when an earlier call has already added it.
            IECRelationshipClass existingRelationshipClass = schema.GetClass("SignalToLabel") as IECRelationshipClass;
            if (existingRelationshipClass != null)
                return existingRelationshipClass;

            ECRelationshipClass relationshipClass = new ECRelationshipClass("SignalToLabel");
            schema.AddClass(relationshipClass);
            // With forward, referencing strength, the Signal side points at the Label side without
            // owning it.
            relationshipClass.StrengthDirection = RelatedInstanceDirection.Forward;
            relationshipClass.Strength = StrengthType.Referencing;

            ItemType itemType = itemTypelib.GetItemTypeByName("Signal");
            IECClass primaryClass = itemType.ECClass;

            itemType = itemTypelib.GetItemTypeByName("Label");
            IECClass secondaryClass = itemType.ECClass;

            IECRelationshipConstraint source = relationshipClass.Source;
            source.AddClass(primaryClass);
            // OneOne cardinality on both ends with polymorphism off ties exactly one Signal
            // instance to exactly one Label instance and excludes derived classes.
            source.Cardinality = RelationshipCardinality.OneOne;
            source.IsPolymorphic = false;

            IECRelationshipConstraint target = relationshipClass.Target;
            target.AddClass(secondaryClass);
            target.Cardinality = RelationshipCardinality.OneOne;
            target.IsPolymorphic = false;

            schema.AddClass(relationshipClass);

            // A non-zero status from UpdateSchema means the schema was not stored, and null is
            // returned so callers skip the relationship.
            if (DgnECManager.Manager.UpdateSchema(schema, Session.Instance.GetActiveDgnFile(), null) != 0)
                return null;

            // The class is read back from the updated schema instead of returning the local
            // object.
            return schema.GetClass("SignalToLabel") as IECRelationshipClass;
        }
        public static DgnModel GetDefaultModel()
        {
            DgnFile activeFile = Session.Instance.GetActiveDgnFile();
            if (activeFile == null)
                return null;

            // Loads the default model of the active file as a root model; the result is null when
            // no file is active.
            ModelId defaultModelId = activeFile.DefaultModelId;
            Bentley.DgnPlatformNET.StatusInt status;
            return activeFile.LoadRootModelById(out status, defaultModelId, true, true, true);
        }
        /// <summary>
        /// No properties are hidden for labels.
        /// </summary>
        public override void HideProperties()
        {
        }
        public static List<LabelItemType> Query()
        {
            List<LabelItemType> slabItems = new List<LabelItemType>();
            ModelElementsCollection elements = Session.Instance.GetActiveDgnModel().GetElements();
            foreach (Element element in elements)
            {
                // Every element in the active model is wrapped, and only wrappers reporting
                // IsValid are kept.
                LabelItemType labelItemType = new LabelItemType(element);

                if (!labelItemType.IsValid)
                    continue;

                slabItems.Add(labelItemType);
            }
            return slabItems;
        }
    }
}
