/*
 * Publishes civil element properties as expression-builder symbols and resolves their values for a
 * given element. PublishCivilPropertiesSymbols reads ECClasses and matching "|"-separated tree
 * paths from RepositoryConnectionManager. It builds a four-level nested NamespaceSymbol tree in
 * the ECContext and fills the shared static dictionary s_propertiesAndPaths, keyed by the quoted
 * dotted symbol path. GetPropertyValueNative is registered with RepositoryConnectionManager by the
 * parameterless constructor; it looks up that dictionary by path and reads the property from the
 * element's instances through GetPropertyValue. CanGenerateECExpression and GetPropertyValueNative
 * repopulate the dictionary through the singleton when it is empty, and DocumentSymbols writes
 * entries from whatever the dictionary holds at call time.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.IO;
using System.Reflection;
using System.Xml;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Graphics;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.DataAccess;
using Bentley.DgnPlatformNET.Elements;
using Bentley.ECObjects;
using Bentley.ECObjects.Expressions;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.UI;
using Bentley.UI.WpfComponents;
using static Bentley.RalmeNo.Objects.Presentation.CivilExpressionNameSymbolsProvider;

namespace Bentley.RalmeNo.Objects.Presentation
{
    public class CivilElementPropertiesSymbolsProvider : IECSymbolProvider, IExpressionBuilderPublisher,
                                                         IValidateSymbolForIntellisense
    {
        /// <summary>
        /// Created on the first GetInstance call and reused afterwards; the lazy publish paths in
        /// ECSymbolsHelperLocal go through this instance.
        /// </summary>
        private static CivilElementPropertiesSymbolsProvider s_instance;
        private readonly GetThisInstanceContext m_instanceContextDelegate;
        private readonly string m_providerName;
        public const string SymbolSet = "Civil_Element_Properties";

        /// <summary>
        /// Registers the native value callback every time this constructor runs, so each
        /// parameterless instance registers it again; the other two constructors do not register
        /// it.
        /// </summary>
        public CivilElementPropertiesSymbolsProvider()
        {
            m_providerName = "CivilPropertiesSymbolProvider";
            RepositoryConnectionManager.RegisterPropertyNativeValue(ECSymbolsHelperLocal.GetPropertyValueNative); 
        }

        public static CivilElementPropertiesSymbolsProvider GetInstance()
        {
            if (s_instance == null)
            {
                s_instance = new CivilElementPropertiesSymbolsProvider();
            }

            return s_instance;
        }

        public CivilElementPropertiesSymbolsProvider(string providerName)
        {
            m_providerName = providerName;
        }

        /// <summary>
        /// Leaves m_providerName unset, so Name returns null for instances built this way.
        /// </summary>
        public CivilElementPropertiesSymbolsProvider(GetThisInstanceContext instanceContextDelegate)
        {
            m_instanceContextDelegate = instanceContextDelegate;
        }

        /// <style>appFunctionStyle</style>
        /// <returns>The name of the symbol provider</returns>
        /// <description>SymbolProviderNames.symbolProviderName</description>
        /// <token>symbolProviderName</token>
        public string Name
        {
            get { return m_providerName; }
        }

        /// <summary>
        /// Is this a symbol that is defined as an instance of a list of values, ie: the ModelPoint symbol returns 0 to n instances
        /// </summary>
        /// <returns></returns>
        public bool IsInstanceListSymbol()
        {
            return false;
        }

        /// <summary>
        /// Workaround to list functions used for this symbol providers behaviors
        /// </summary>
        public IList<string> DeclaringTypeNames
        {
            get
            {
                return new List<string>
                    {
                        typeof (ECSymbolsHelperLocal).ToString()
                    };
            }
        }

        /// <summary>
        /// Checks if this symbol set should be automatically made available for the given context
        /// </summary>
        /// <param name="context"></param>
        /// <param name="method"></param>
        /// <param name="accessor">Accessor string for the symbol</param>
        /// <returns></returns>
        public bool CanShowMethodSymbol(ECContext context, MethodSymbol method, string accessor)
        {
            // Only this symbol type is shown, and it is the type AddCivilPropertiesSymbols creates
            // for each property, so every property symbol published here passes.
            if (method is StaticMethodWithContextAndSymbolInfoSymbol)
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Writes one SymbolProvider root named after the assembly file, appends the resource
        /// documentation, then two Symbol entries per registered property. When
        /// s_propertiesAndPaths is empty, only the resource documentation is written.
        /// </summary>
        public void DocumentSymbols(XmlTextWriter writer)
        {
            var assembly = Assembly.GetExecutingAssembly();
            Directory.GetCurrentDirectory();

            // this will be the root of what is passed into the Earl parser
            writer.WriteStartElement("SymbolProvider");
            // Uses only the file name of the assembly location, e.g. "X.dll" rather than the full
            // directory path.
            writer.WriteAttributeString("name", Path.GetFileName(assembly.Location));

            // attempt to find the symbol expression file to add it to the symbol doc file
            ECSymbolProviderManager.AddSymbolDocumentationFromResource(writer, Path.GetDirectoryName(assembly.Location) + "\\SymbolExpressionNameSymbolsDoc.xml",
                                                                 "NewSymbolProviderAtManaged.Resources", assembly);

            // We will iterate over our property list and add it as an available property to the expression builder
            foreach (var value in ECSymbolsHelperLocal.s_propertiesAndPaths.Values)
            {
                // The display label is wrapped in literal double quotes, so a label Station Start
                // is documented as "Station Start" including the quotes.
                DocumentSymbols(writer, ("\"" + value.DisplayLabel + "\""),
                                StringLocalizer.Instance.GetLocalizedString("CivilElementProperty"), "ECSymbolsHelperLocal.GetProperty");
            }
            writer.WriteEndElement();
        }

        /// <summary>
        /// Writes the same description twice: once under the set named after this class with the
        /// quoted label, and once under SymbolSet with the fixed test function name.
        /// </summary>
        private void DocumentSymbols(XmlTextWriter writer, string functionNameDocumentation, string functionDescription, string functionNameTest)
        {
            // show symbol in the field symbols
            writer.WriteStartElement("Symbol");
            writer.WriteElementString("Set", "CivilElementPropertiesSymbolsProvider");
            writer.WriteElementString("Name", functionNameDocumentation);
            writer.WriteElementString("Returns", "text");
            writer.WriteElementString("Description", functionDescription);
            writer.WriteEndElement();

            // show symbol for our test
            writer.WriteStartElement("Symbol");
            writer.WriteElementString("Set", SymbolSet);
            writer.WriteElementString("Name", functionNameTest);
            writer.WriteElementString("Returns", "text");
            writer.WriteElementString("Description", functionDescription);
            writer.WriteEndElement();
        }

        public void SymbolUsageComplete(StringCollection contextStrings)
        {
            return;
        }

        public bool ProvidesSymbol(string symbol)
        {
            // Exact, case-sensitive comparison, so only the literal SymbolSet string is claimed.
            return (symbol == SymbolSet);
        }

        /// <summary>
        /// Publish symbols.
        /// </summary>
        /// <param name="currentContext"></param>
        /// <param name="contextObject"></param>
        /// <param name="requiredSymbolSets"></param>
        public void PublishSymbols(ref ECContext currentContext, object contextObject, StringCollection requiredSymbolSets)
        {
            // A null set list means publish unconditionally; otherwise the list must contain the
            // quoted localized name, the same string GetListOfPublishSymbolSet returns.
            if (null == requiredSymbolSets || requiredSymbolSets.Contains(ECSymbolsHelperLocal.ReplaceSpaces(StringLocalizer.Instance.GetLocalizedString("CivilElementProperties"))))
            {
                // Adds the identity entry only if it is absent, so repeated publishes do not
                // create duplicates.
                if (!ExpressionBuilderCardManager.IdentityEntries.Contains(
                    ECSymbolsHelperLocal.ReplaceSpaces(StringLocalizer.Instance.GetLocalizedString("CivilElementProperties"))))
                    {
                        ExpressionBuilderCardManager.IdentityEntries.Add(
                        ECSymbolsHelperLocal.ReplaceSpaces(StringLocalizer.Instance.GetLocalizedString("CivilElementProperties")));
                    }                

                PublishCivilPropertiesSymbols(ref currentContext);
            }
        }

        /// <summary>
        /// Publishes the civil specfic symbols.
        /// </summary>
        /// <param name="Context"></param>
        public void PublishCivilPropertiesSymbols(ref ECContext Context)
        {
            // The two lists are parallel: treePathsList[i] holds the tree paths belonging to
            // treeLevelECClasses[i].
            List<List<string>> treePathsList = new List<List<string>>();
            List<ECClass> treeLevelECClasses = new List<ECClass>();
            RepositoryConnectionManager.Instance.GetCustomFieldECClassesAndTreePaths(ref treePathsList, ref treeLevelECClasses);

            // Cleared before rebuilding so the dictionary reflects only the classes returned by
            // this call.
            ECSymbolsHelperLocal.s_propertiesAndPaths.Clear();           

            // Add ECProperties to s_propertiesAndPaths list
            int index = -1;
            foreach (var treePathList in treePathsList)
            {
                // Index keeps the class list aligned with the current path list; it assumes
                // treeLevelECClasses has at least as many entries as treePathsList.
                index++;
                // Civil Element class
                if (treeLevelECClasses[index] != null && !FilteredSchema(treeLevelECClasses[index].Schema))
                {
                    foreach (string treePaths in treePathList)
                    {
                        // A path must split into exactly four parts, Main|Group|Type|ClassName; a
                        // path with three or five parts is skipped silently.
                        string[] propertyCategories = treePaths.Split(new Char[] { '|' });
                        if (propertyCategories.Length == 4)
                        {
                            AddCivilPropertiesSymbols(treeLevelECClasses[index], propertyCategories[0], propertyCategories[1], propertyCategories[2],
                            propertyCategories[3], ref Context);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Exact, case-sensitive match on the two schema names; classes from either schema get no
        /// symbols.
        /// </summary>
        private bool FilteredSchema(IECSchema schema)
        {
            if (schema.Name.Equals("CifAnnotationElementSchema") || schema.Name.Equals("CifNamedBoundarySchema"))
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Adds custom field symbols.
        /// </summary>
        /// <param name="propertiesClass"></param>
        /// <param name="civilElementPropertiesMain"></param>
        /// <param name="civilElementGroup"></param>
        /// <param name="civilElementType"></param>
        /// <param name="civilClassName"></param>
        /// <param name="Context"></param>
        private static void AddCivilPropertiesSymbols(ECClass propertiesClass, string civilElementPropertiesMain, string civilElementGroup, string civilElementType, string civilClassName, ref ECContext Context)
        {
            // Proceeds only when the path's last segment equals the class Name, so a path naming
            // another class adds nothing.
            if (propertiesClass == null || propertiesClass.Name != civilClassName)
                return;
            
            // OuterNamespaceSymbol - Civil Element Properties
            var outerNamespaceSymbol = Context == null ? null :
                                Context.Find(ECSymbolsHelperLocal.ReplaceSpaces(civilElementPropertiesMain), false) as NamespaceSymbol;
            // When Context is null, as in GetPropertyValueNative, the namespace is built in a
            // throwaway context and never attached, but the dictionary is still filled below.
            if (outerNamespaceSymbol == null)
            {
                ECContext tempContext = new ECContext();
                outerNamespaceSymbol = new NamespaceSymbol(ECSymbolsHelperLocal.ReplaceSpaces(civilElementPropertiesMain), tempContext);
                if (Context != null)
                {
                    Context.AddSymbol(outerNamespaceSymbol);
                }
            }

            // OuterNamedContext - Civil Group
            var outerNamedContext = outerNamespaceSymbol.NamedContext.Find(ECSymbolsHelperLocal.ReplaceSpaces(civilElementGroup), false) as NamespaceSymbol;
            if (outerNamedContext == null)
            {
                ECContext tempContext1 = new ECContext();
                outerNamedContext = new NamespaceSymbol(ECSymbolsHelperLocal.ReplaceSpaces(civilElementGroup), tempContext1);
                outerNamespaceSymbol.NamedContext.AddSymbol(outerNamedContext);
            }

            // MiddleNamespaceSymbol - Civil Element Type
            var middleNamespaceSymbol = outerNamedContext.NamedContext.Find(ECSymbolsHelperLocal.ReplaceSpaces(civilElementType), false) as NamespaceSymbol;
            if (middleNamespaceSymbol == null)
            {
                ECContext tempContext1 = new ECContext();
                middleNamespaceSymbol = new NamespaceSymbol(ECSymbolsHelperLocal.ReplaceSpaces(civilElementType), tempContext1);
                outerNamedContext.NamedContext.AddSymbol(middleNamespaceSymbol);
            }

            // InnerNamedContext
            var namespaceSymbol = middleNamespaceSymbol.NamedContext.Find(ECSymbolsHelperLocal.ReplaceSpaces(propertiesClass.DisplayLabel), false) as NamespaceSymbol;
            if (namespaceSymbol == null)
            {
                ECContext tempContext = new ECContext();
                namespaceSymbol = new NamespaceSymbol(ECSymbolsHelperLocal.ReplaceSpaces(propertiesClass.DisplayLabel), tempContext);
                middleNamespaceSymbol.NamedContext.AddSymbol(namespaceSymbol);
            }

            // Each property symbol is bound by name to the static GetProperty method on
            // ECSymbolsHelperLocal.
            TypeIdentifier typeIdentifier = new TypeIdentifier(typeof(ECSymbolsHelperLocal));

            // We will iterate over our property list and add it as an available property to the expression builder
            foreach (IECProperty ecProperty in propertiesClass)
            {
                Symbol symbol = new StaticMethodWithContextAndSymbolInfoSymbol(ecProperty,
                    ECSymbolsHelperLocal.ReplaceSpaces(ecProperty.DisplayLabel), typeIdentifier, "GetProperty");

                namespaceSymbol.NamedContext.AddSymbol(symbol);

                // Example: main Civil, group G, type T, class label L and property P give
                // "Civil"."G"."T"."L"."P"() with every segment quoted; GetPropertyValueNative must
                // receive exactly this string.
                string symbolPath = ECSymbolsHelperLocal.ReplaceSpaces(civilElementPropertiesMain) + "." + ECSymbolsHelperLocal.ReplaceSpaces(civilElementGroup) + "." + ECSymbolsHelperLocal.ReplaceSpaces(civilElementType)
                                        + "." + ECSymbolsHelperLocal.ReplaceSpaces(propertiesClass.DisplayLabel)
                                        + "."  + ECSymbolsHelperLocal.ReplaceSpaces(ecProperty.DisplayLabel) + "()";
                // The first property registered for a path wins; later duplicates are skipped
                // without error.
                if (!ECSymbolsHelperLocal.s_propertiesAndPaths.ContainsKey(symbolPath))
                {
                    ECSymbolsHelperLocal.s_propertiesAndPaths.Add(symbolPath, ecProperty);
                }
            }
        }

        /// <summary>
        /// Gets the list of symbol sets to publish.
        /// </summary>
        /// <returns>The list of symbol sets to publish.</returns>
        public IList<string> GetListOfPublishSymbolSet()
        {
            // Returns one entry, the quoted localized name that PublishSymbols checks for.
            List<string> listOfpublishContextLibs = new List<string>();
            listOfpublishContextLibs.Add(ECSymbolsHelperLocal.ReplaceSpaces(StringLocalizer.Instance.GetLocalizedString("CivilElementProperties")));
            return listOfpublishContextLibs;
        }

        /// <summary>
        /// Helper methods to retrieve custom field symbols
        /// </summary>    
        public static class ECSymbolsHelperLocal
        {
            #region fields

            /// <summary>
            /// Maps the quoted symbol path to its ECProperty. It is cleared and refilled on each
            /// publish and read by DocumentSymbols, CanGenerateECExpression and
            /// GetPropertyValueNative.
            /// </summary>
            internal static Dictionary<string, IECProperty> s_propertiesAndPaths = new Dictionary<string, IECProperty>();

            /// <summary>
            /// Fallback lookup used by GetPropertyValueNative when a path is not in
            /// s_propertiesAndPaths; each delegate receives the element and the argument string.
            /// </summary>
            internal static Dictionary<string, GetExpressionValueDelegate> s_expressionsAndPaths = new Dictionary<string, GetExpressionValueDelegate>();
            #endregion

            #region Help Methods
            /// <summary>
            /// Determines if the property can be generated as an expression builder property
            /// </summary>
            /// <param name="property"></param>
            public static bool CanGenerateECExpression(IECProperty property)
            {
                // An empty dictionary triggers a publish into a fresh context, so the answer does
                // not depend on the expression builder having run first.
                if (ECSymbolsHelperLocal.s_propertiesAndPaths.Count == 0)
                {
                    ECContext ctx = new ECContext();
                    CivilElementPropertiesSymbolsProvider.GetInstance().PublishCivilPropertiesSymbols(ref ctx);
                }

                foreach (IECProperty prop in ECSymbolsHelperLocal.s_propertiesAndPaths.Values)
                {
                    // Returns true as soon as any registered property's class passes Is against
                    // the given property's class; false when none does or nothing was published.
                    if (prop.ClassDefinition.Is(property.ClassDefinition))
                    {
                        return true;
                    }
                }
                return false;
            }

            #endregion

            #region Native Handlers
            /// <summary>
            /// Native handler to get the value of the property in path.
            /// </summary>
            /// <param name="elementRef"></param>
            /// <param name="argument"></param>
            /// <param name="pathway"></param>
            /// <returns></returns>
            public static object GetPropertyValueNative(IntPtr elementRef, ref object argument, string pathway)
            {
                // Publishes with a null context, which fills only the dictionary and adds no
                // symbols anywhere.
                if (ECSymbolsHelperLocal.s_propertiesAndPaths.Count == 0)
                {
                    ECContext ctx = null;
                    CivilElementPropertiesSymbolsProvider.GetInstance().PublishCivilPropertiesSymbols(ref ctx);
                }

                // The argument must be non-null, because ToString is called on it directly.
                string strArg = argument.ToString();
                var element = Element.GetFromElementRef(elementRef);
                if (element != null && ECSymbolsHelperLocal.s_propertiesAndPaths.ContainsKey(pathway))
                {
                    int i;
                    // An argument that parses as an int, e.g. "2", is passed as the raw string to
                    // Alignment_CurveInformation_Internal; an empty or non-numeric argument reads
                    // the plain property value.
                    if (!string.IsNullOrEmpty(strArg) && int.TryParse(strArg, out i))
                        return Alignment_CurveInformation_Internal(element, strArg, ECSymbolsHelperLocal.s_propertiesAndPaths[pathway]);

                    bool found;
                    // The found flag is ignored, so a missing value and an unset value both come
                    // back as null.
                    return GetPropertyValue(element, ECSymbolsHelperLocal.s_propertiesAndPaths[pathway],  out found);

                }
                // Reached only for paths absent from s_propertiesAndPaths.
                if (element != null && s_expressionsAndPaths.ContainsKey(pathway))
                {
                    return s_expressionsAndPaths[pathway](element, strArg);
                }
                // Null when the element ref does not resolve or neither dictionary knows the path.
                return null;
            }

            /// <summary>
            /// Returns the value of a given property
            /// </summary>
            /// <param name="elem"></param>
            /// <param name="property"></param>
            /// <param name="found"></param>
            /// <returns></returns>
            internal static object GetPropertyValue(Element elem, IECProperty property, out bool found)
            {
                // Found stays false unless a matching instance with a non-null value is reached.
                found = false;
                if (elem != null)
                {
                    var objKey = RepositoryConnectionManager.Instance.GetECObjectKey(elem);
                    // Without an ECObjectKey the element has no property-pane instances to search.
                    if (objKey == null)
                        return null;
                    var instances =
                        ObjectHandlerManager.Instance.GetPropertiesForPropertyPane(objKey, false);
                    // The first instance whose class passes Is against the property's class
                    // decides the result; later instances are not examined.
                    foreach (IECInstance ecInstance in instances)
                    {
                        if (ecInstance.ClassDefinition.Is(property.ClassDefinition))
                        {
                            // properties are displayed as "Not Set" if value was not set
                            if (ecInstance[property.Name].IsNull)
                                return null;

                            // Set before formatting, so a formatted, converted or raw value all
                            // count as found.
                            found = true;
                            var formatter = ECPropertyPane.GetTypeConverterInstance(property);
                            var converter = ECPropertyPane.GetTypeConverter(property);
                            var fmtr = ECPropertyPane.GetPropertyValueFormatter(property);

                            var ipsvFormatter = formatter as IDGNECPropertyValueFormatter;
                            string extendedType = ECPropertyPane.GetExtendedTypeName(property);
                            if (!string.IsNullOrEmpty(extendedType))
                            {
                                ECObjects.ECObjects.ExtendedTypeHelper.LocatePropertyValueFormatter(extendedType, property, true);
                            }
                            // Formatter selection order: a DGN expression formatter converts the
                            // whole property value, then a standard-values translator that can
                            // produce text returns the display string, and otherwise the raw
                            // NativeValue is returned.
                            if (ipsvFormatter != null)
                            {
                                var value = ecInstance[property.Name];
                                if (ipsvFormatter != null)
                                {
                                    return (formatter as IECPropertyValueFormatter).ConvertToExpressionType(value);
                                }
                            }
                            else if (formatter != null && formatter is IStandardValuesTranslator && formatter.CanConvertTo(typeof(string)))
                            {
                                return formatter.ConvertToString(ecInstance[property.Name].NativeValue);
                            }
                            return ecInstance[property.Name].NativeValue;
                        }

                    }
                }
                return null;
            }
            #endregion

            /// <summary>
            /// Wraps the value in double quotes rather than altering spaces: Station Start becomes
            /// "Station Start". Every symbol name and dictionary key is built with it, so lookups
            /// must quote the same way.
            /// </summary>
            internal static string ReplaceSpaces(string value)
            {  
                return "\"" + value + "\"";                
            }
        }
    }
}
