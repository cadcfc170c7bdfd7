/*
 * Exposes a fixed set of 21 civil expression functions to an ECObjects expression engine and
 * evaluates them against a drawing element. There are three parallel registrations.
 * PublishCivilExpressionNameSymbols binds each public static method by name inside a localized
 * namespace. GetCivilExpressionNames hands the same functions out as (Element, string) delegates
 * and mirrors them into a static keyed collection owned by
 * CivilElementPropertiesSymbolsProvider.ECSymbolsHelperLocal. DocumentSymbols writes XML help for
 * them. Each public method turns its ECContext into an element through GetElement and forwards to
 * an Internal twin; the twin returns a per-function default when the element is null and otherwise
 * passes a CivilExpressionMethodType and an argument list to
 * CivilExpressionBuilder.GetCivilExpression. Adding a function means touching all three lists plus
 * a public/Internal method pair, keeping localization keys, method-name strings and delegate
 * targets in step.
 */
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using Bentley.ECObjects.Expressions;
using System.IO;
using System.Reflection;
using System.Xml;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.DataAccess;
using Bentley.RalmeNo.Formatting;
using Bentley.ECObjects.Schema;
using Bentley.DgnPlatformNET.Elements;
using Bentley.GeometryNET;

using Bentley.RalmeNo.Objects.Presentation.SymbolDocumentationHelpers;
namespace Bentley.RalmeNo.Objects.Presentation
   {
   /// <summary>
   /// Provides civil expression name symbols for the expression builder
   /// </summary>
   public partial class CivilExpressionNameSymbolsProvider : IECSymbolProvider, IExpressionBuilderPublisher
      {
      #region Private Members
      /// <summary>
      /// Assigned only by the constructor that takes a GetThisInstanceContext; instances built with
      /// the other two constructors hold null here.
      /// </summary>
      private GetThisInstanceContext m_instanceContextDelegate;
      /// <summary>
      /// Backing value for Name. The parameterless constructor sets it to SymbolSet and the string
      /// constructor sets it to whatever it is given. The delegate constructor never assigns it, so
      /// it stays null for those instances.
      /// </summary>
      private string m_providerName;
      #endregion

      #region Public symbols -- organized by topic
      /// <summary>
      /// Name of the symbol set
      /// </summary>
      public const string SymbolSet = "Civil_Expression_Name";
      #endregion

      #region Symbol provider members
      /// <summary>
      /// Create a symbol provider named after the symbol set
      /// </summary>
      public CivilExpressionNameSymbolsProvider ()
         {

         // Defaults the provider name to the SymbolSet constant, the same literal that
         // ProvidesSymbol compares against. A provider built this way therefore reports a Name
         // equal to the symbol it claims to provide.
         this.m_providerName = SymbolSet;
         }

      /// <summary>
      /// Create a symbol provider with the given name
      /// </summary>
      public CivilExpressionNameSymbolsProvider (string providerName)
         {

         // The name is stored exactly as passed, with no null or empty check, and Name returns it
         // unchanged. A caller-chosen name need not match SymbolSet, which is what ProvidesSymbol
         // still tests against.
         this.m_providerName = providerName;
         }
      
      /// <summary>
      /// Create a symbol provider with a method returning a object instance
      /// </summary>
      /// <param name="instanceContextDelegate"></param>
      public CivilExpressionNameSymbolsProvider (GetThisInstanceContext instanceContextDelegate)
         {
         // Only the context delegate is captured here. m_providerName keeps its default of null,
         // so Name on an instance built this way returns null rather than SymbolSet.
         this.m_instanceContextDelegate = instanceContextDelegate;
         }

      /// <summary>
      /// Turns localized display text into an identifier-style symbol name by replacing every
      /// single space with an underscore. For example, "Station Start" becomes "Station_Start", and
      /// two adjacent spaces become two underscores. Tabs and other whitespace are left as they
      /// are. Every published namespace and function name, and every delegate display name, passes
      /// through here so that localized strings containing spaces still form usable names. A null
      /// value throws NullReferenceException at the Replace call.
      /// </summary>
      internal static string ReplaceSpaces (string value)
         {
         // String.Replace returns a new string, so the caller's value is not altered; text without
         // spaces comes back equal to the input.
         return value.Replace (" ", "_");
         }

      /// <summary>
      /// Name of the provider
      /// </summary>
      public string Name
         {
         // Read-only view of the name captured at construction. There is no setter, so the
         // reported name cannot change over the provider's lifetime.
         get
            {
            return this.m_providerName;
            }
         }

      #region SymbolDocumentation
      /* [Documentation]
      <symbolsetdocs>
       <symbolset name="CivilExpressionNameSymbolsProvider">
       <description>
          These symbols support evaluation of the expression symbols necessary to build up a civil symbology
          expression for the description field of backwards compatible civil feature definitions.
       </description>
      </symbolset>
      </symbolsetdocs>
      */

      /// <summary>
      /// Writes the documentation of the provided symbols
      /// </summary>
      /// <param name="writer"></param>
      public void DocumentSymbols (XmlTextWriter writer)
         {
         // The executing assembly's location serves two purposes below: its file name becomes the
         // provider name attribute, and its directory is where the documentation XML file is
         // looked for.
         Assembly thisAssembly = Assembly.GetExecutingAssembly ();
         string currentDirectory = Directory.GetCurrentDirectory ();
         // Opens the SymbolProvider wrapper. Every Symbol element written by the calls below nests
         // inside it until the WriteEndElement at the end of this method, so an exception between
         // the two leaves the writer with an unclosed element.
         writer.WriteStartElement ("SymbolProvider");
         // Only the file-name part of the assembly path is written; for example, a location ending
         // in \bin\X.dll produces the attribute value "X.dll".
         writer.WriteAttributeString ("name", Path.GetFileName (thisAssembly.Location));
         // Hand-written documentation is merged first, from a file named
         // SymbolExpressionNameSymbolsDoc.xml in the assembly's directory, with a resource name
         // and this assembly passed as the remaining arguments. The path is joined with a literal
         // backslash rather than Path.Combine. After this, each call to the private overload emits
         // two Symbol elements for one function. The first eight functions use fixed, unlocalized
         // display names with explicit signatures. The rest build their display name from
         // ReplaceSpaces over the localized text plus a suffix such as "(eccontext)" or
         // "(eccontext, int32)".
         ECSymbolProviderManager.AddSymbolDocumentationFromResource(writer
            , Path.GetDirectoryName(thisAssembly.Location) + @"\SymbolExpressionNameSymbolsDoc.xml"
            , "NewSymbolProviderAtManaged.Resources"
            , thisAssembly
            );

         // StationStart(context, referenceElementName)
         this.DocumentSymbols(writer, "StationStart(eccontext, string)"
            , StringLocalizer.Instance.GetLocalizedString("Start_Station_calculated_from_Reference_Element")
            , "ReferenceElementName"
            , StringLocalizer.Instance.GetLocalizedString("Reference_Element_to_compute_StartStation_from")
            , "CivilExpression.StationStart(\"Geom1\") OR CivilExpression.StationStart(this.ReferenceElement)"
            , "StationStart"
            , "number"
            , "string");

         // StationEnd(context, referenceElementName)
         this.DocumentSymbols(writer, "StationEnd(eccontext, string)"
            , StringLocalizer.Instance.GetLocalizedString("End_Station_calculated_from_Reference_Element")
            , "ReferenceElementName"
            , StringLocalizer.Instance.GetLocalizedString("Reference_Element_to_compute_EndStation_from")
            , "CivilExpression.StationEnd(\"Geom1\") OR CivilExpression.StationEnd(this.ReferenceElement)"
            , "StationEnd"
            , "number"
            , "string");

         // OffsetStart(context, referenceElementName)
         this.DocumentSymbols(writer, "OffsetStart(eccontext, string)"
            , StringLocalizer.Instance.GetLocalizedString("Start_Offset_calculated_from_Reference_Element")
            , "ReferenceElementName"
            , StringLocalizer.Instance.GetLocalizedString("Reference_Element_to_compute_StartOffset_from")
            , "CivilExpression.OffsetStart(\"Geom1\") OR CivilExpression.OffsetStart(this.ReferenceElement)"
            , "OffsetStart"
            , "number"
            , "string");

         // OffsetEnd(context, referenceElementName)
         this.DocumentSymbols(writer, "OffsetEnd(eccontext, string)"
            , StringLocalizer.Instance.GetLocalizedString("End_Offset_calculated_from_Reference_Element")
            , "ReferenceElementName"
            , StringLocalizer.Instance.GetLocalizedString("Reference_Element_to_compute_EndOffset_from")
            , "CivilExpression.OffsetEnd(\"Geom1\") OR CivilExpression.OffsetEnd(this.ReferenceElement)"
            , "OffsetEnd"
            , "number"
            , "string");

         // ElevationStart(context, referenceElementName)
         this.DocumentSymbols(writer, "ElevationStart(eccontext, string)"
            , StringLocalizer.Instance.GetLocalizedString("Elevation_Start_calculated_from_Reference_Element")
            , "ReferenceElementName"
            , StringLocalizer.Instance.GetLocalizedString("Reference_Element_to_compute_StartElevation_from")
            , "CivilExpression.ElevationStart(\"Geom1\") OR CivilExpression.ElevationStart(this.ReferenceElement)"
            , "ElevationStart"
            , "number"
            , "string");

         // ElevationEnd(context, referenceElementName)
         this.DocumentSymbols(writer, "ElevationEnd(eccontext, string)"
            , StringLocalizer.Instance.GetLocalizedString("Elevation_End_calculated_from_Reference_Element")
            , "ReferenceElementName"
            , StringLocalizer.Instance.GetLocalizedString("Reference_Element_to_compute_EndElevation_from")
            , "CivilExpression.ElevationEnd(\"Geom1\") OR CivilExpression.ElevationEnd(this.ReferenceElement)"
            , "ElevationEnd"
            , "number"
            , "string");

         // StationEquationNameStart(context, referenceElementName)
         this.DocumentSymbols(writer, "StationEquationNameStart(eccontext, string)"
            , StringLocalizer.Instance.GetLocalizedString("Station_Equation_Name_Start_calculated_from_Reference_Element")
            , "ReferenceElementName"
            , StringLocalizer.Instance.GetLocalizedString("Reference_Element_to_compute_StartStationEquationName_from")
            , "CivilExpression.StationEquationNameStart(\"Geom1\") OR CivilExpression.StationEquationNameStart(this.ReferenceElement)"
            , "StationEquationNameStart"
            , "number"
            , "string");

         // StationEquationNameEnd(context, referenceElementName)
         this.DocumentSymbols(writer, "StationEquationNameEnd(eccontext, string)"
            , StringLocalizer.Instance.GetLocalizedString("Station_Equation_Name_End_calculated_from_Reference_Element")
            , "ReferenceElementName"
            , StringLocalizer.Instance.GetLocalizedString("Reference_Element_to_compute_EndStationEquationName_from")
            , "CivilExpression.StationEquationNameEnd(\"Geom1\") OR CivilExpression.StationEquationNameEnd(this.ReferenceElement)"
            , "StationEquationNameEnd"
            , "number"
            , "string");

         // Corridor_HorizontalAlignmentName(context)
         this.DocumentSymbols(writer, ReplaceSpaces(StringLocalizer.Instance.GetLocalizedString("Corridor_HorizontalAlignmentName")) + "(eccontext)"
            , StringLocalizer.Instance.GetLocalizedString("Corridor_HorizontalAlignmentName")
            , "", "" // no parameter name or documentation
            , "CivilExpression.Corridor_Horizontal_Alignment_Name()"
            , "Corridor_Horizontal_Alignment_Name"
            , "text"
            , "string");

         // Corridor_VerticalAlignmentName(context)
         this.DocumentSymbols(writer, ReplaceSpaces(StringLocalizer.Instance.GetLocalizedString("Corridor_VerticalAlignmentName")) + "(eccontext)"
            , StringLocalizer.Instance.GetLocalizedString("Corridor_VerticalAlignmentName")
            , "", "" // no parameter name or documentation
            , "CivilExpression.Corridor_Vertical_Alignment_Name()"
            , "Corridor_Vertical_Alignment_Name"
            , "text"
            , "string");

         // Corridor_CorridorName(context)
         this.DocumentSymbols(writer, ReplaceSpaces(StringLocalizer.Instance.GetLocalizedString("Corridor_Name")) + "(eccontext)"
            , StringLocalizer.Instance.GetLocalizedString("Corridor_Name")
            , "", "" // no parameter name or documentation
            , "CivilExpression.Corridor_Name()"
            , "Corridor_Name"
            , "text"
            , "string");

         // Corridor_CorridorTemplateName(context, index)
         this.DocumentSymbols(writer, ReplaceSpaces(StringLocalizer.Instance.GetLocalizedString("Corridor_TemplateName")) + "(eccontext, int32)"
            , StringLocalizer.Instance.GetLocalizedString("Corridor_TemplateName")
            , "Index"
            , StringLocalizer.Instance.GetLocalizedString("TemplateIndex")
            , "CivilExpression.Corridor_Template_Name(1) "
            , "Corridor_Template_Name"
            , "text"
            , "number");

         // Corridor_CorridorTemplateDropStartStation(context, index)
         this.DocumentSymbols(writer, ReplaceSpaces(StringLocalizer.Instance.GetLocalizedString("Corridor_TemplateDropStartStation")) + "(eccontext, int32)"
            , StringLocalizer.Instance.GetLocalizedString("Corridor_TemplateDropStartStation")
            , "Index"
            , StringLocalizer.Instance.GetLocalizedString("TemplateIndex")
            , "CivilExpression.Corridor_Template_Drop_Start_Station(1) "
            , "Corridor_Template_Drop_Start_Station"
            , "number"
            , "number");

         // Corridor_CorridorTemplateDropEndStation(context, index)
         this.DocumentSymbols(writer, ReplaceSpaces(StringLocalizer.Instance.GetLocalizedString("Corridor_TemplateDropEndStation")) + "(eccontext, int32)"
            , StringLocalizer.Instance.GetLocalizedString("Corridor_TemplateDropEndStation")
            , "Index"
            , StringLocalizer.Instance.GetLocalizedString("TemplateIndex")
            , "CivilExpression.Corridor_Template_Drop_End_Station(1) "
            , "Corridor_Template_Drop_End_Station"
            , "number"
            , "number");

         // SurfaceTemplate_TemplateName(context)
         this.DocumentSymbols(writer, ReplaceSpaces(StringLocalizer.Instance.GetLocalizedString("SurfaceTemplate_TemplateName")) + "(eccontext)"
            , StringLocalizer.Instance.GetLocalizedString("SurfaceTemplate_TemplateName")
            , "", "" // no parameter name or documentation
            , "CivilExpression.Surface_Template_Template_Name()"
            , "Surface_Template_Template_Name"
            , "text"
            , "string");

         // SurfaceTemplate_TerrainName(context)
         this.DocumentSymbols(writer, ReplaceSpaces(StringLocalizer.Instance.GetLocalizedString("SurfaceTemplate_TerrainName")) + "(eccontext)"
            , StringLocalizer.Instance.GetLocalizedString("SurfaceTemplate_TerrainName")
            , "", "" // no parameter name or documentation
            , "CivilExpression.Surface_Template_Terrain_Name()"
            , "Surface_Template_Terrain_Name"
            , "text"
            , "string");

         // Element_Description(context)
         this.DocumentSymbols(writer, ReplaceSpaces(StringLocalizer.Instance.GetLocalizedString("Element_Description")) + "(eccontext)"
            , StringLocalizer.Instance.GetLocalizedString("Element_Description")
            , "", "" // no parameter name or documentation
            , "CivilExpression.Element_Description()"
            , "Element_Description"
            , "text"
            , "string");

         // StationAtStartPoint(context)
         this.DocumentSymbols(writer, ReplaceSpaces(StringLocalizer.Instance.GetLocalizedString("StationAtStartPoint")) + "(eccontext)"
            , StringLocalizer.Instance.GetLocalizedString("StationAtStartPoint_Documentation")
            , "", "" // no parameter name or documentation
            , "CivilExpression.StationAtStartPoint()"
            , "StationAtStartPoint"
            , "number"
            , "number");

         // StationAtEndPoint(context)
         this.DocumentSymbols(writer, ReplaceSpaces(StringLocalizer.Instance.GetLocalizedString("StationAtEndPoint")) + "(eccontext)"
            , StringLocalizer.Instance.GetLocalizedString("StationAtEndPoint_Documentation")
            , "", "" // no parameter name or documentation
            , "CivilExpression.StationAtEndPoint()"
            , "StationAtEndPoint"
            , "number"
            , "number");

         // StationAtIntersectionPoint(context)
         this.DocumentSymbols(writer, ReplaceSpaces(StringLocalizer.Instance.GetLocalizedString("StationAtIntersectionPoint")) + "(eccontext)"
            , StringLocalizer.Instance.GetLocalizedString("StationAtIntersectionPoint_Documentation")
            , "", "" // no parameter name or documentation
            , "CivilExpression.StationAtIntersectionPoint()"
            , "StationAtIntersectionPoint"
            , "number"
            , "number");

         // MeshLength(context, pointName)
         this.DocumentSymbols(writer, ReplaceSpaces(StringLocalizer.Instance.GetLocalizedString("MeshLength")) + "(eccontext, string)"
            , StringLocalizer.Instance.GetLocalizedString("MeshLength")
            , "TemplatePointName"
            , StringLocalizer.Instance.GetLocalizedString("TemplatePointNameToComputeLengthAlong")
            , "CivilExpression.MeshLength(\"L-CBKT\")"
            , "Mesh_Length"
            , "number"
            , "string");

         // Closes the SymbolProvider element opened at the start. By now 21 functions have been
         // documented, each as a pair of Symbol elements, so the wrapper holds 42 generated Symbol
         // children after whatever the resource merge wrote.
         writer.WriteEndElement ();  // SymbolProvider
         }

      /// <summary>
      /// Writes one function twice. The first copy is a documentation Symbol in the set
      /// "CivilExpressionNameSymbolsProvider" under the display name, with an Example block. The
      /// second is a Symbol in the SymbolSet set under functionNameTest, without an example. The
      /// returns argument fills both the Returns element and the example's Result, so Result holds
      /// a type word such as "number" or "text" rather than a computed value. parameterType
      /// describes only the single parameter; functions with no parameter pass "" for its name and
      /// description.
      /// </summary>
      private void DocumentSymbols(XmlTextWriter writer, string functionNameDocumentation,
                                    string functionDescription, string parameterName, string parameterDescription,
                                    string example, string functionNameTest, string returns, string parameterType)
         {
         // write the documentation symbols
         writer.WriteStartElement("Symbol");
         // This set name is a literal rather than SymbolSet, so documentation entries and test
         // entries end up in two different sets even though they describe the same function.
         writer.WriteElementString("Set", "CivilExpressionNameSymbolsProvider");
         writer.WriteElementString("Name", functionNameDocumentation);
         writer.WriteElementString("Returns", returns);
         writer.WriteElementString("Description", functionDescription);
         // The Parameter block is omitted only when parameterName is exactly the empty string,
         // which is how the zero-argument functions suppress it. A null parameterName is not equal
         // to string.Empty and would still produce a Parameter element.
         if (parameterName != string.Empty)
            {
            writer.WriteStartElement("Parameter");
            writer.WriteElementString("Name", parameterName);
            writer.WriteElementString("Type", parameterType);
            writer.WriteElementString("Description", parameterDescription);
            writer.WriteEndElement();  // Parameter
            }
         writer.WriteStartElement("Example");
         // The expression text is written verbatim, including the trailing space that some
         // template examples carry, and is not checked against the registered names.
         writer.WriteElementString("Expression", example);
         writer.WriteElementString("Result", returns);
         writer.WriteEndElement();  // Example
         writer.WriteEndElement();  // Symbol

         // write the test symbols that are used by the unit tests
         writer.WriteStartElement("Symbol");
         // The test copy is named with functionNameTest, a fixed literal such as
         // "Corridor_Template_Name", so its name stays the same in every language. The display
         // name in the first copy, by contrast, follows the localized string for most functions.
         writer.WriteElementString("Set", SymbolSet);
         writer.WriteElementString("Name", functionNameTest);
         writer.WriteElementString("Returns", returns);
         writer.WriteElementString("Description", functionDescription);
         // Uses the same emptiness test as the first copy, so both copies of a function agree on
         // whether it declares a parameter.
         if (parameterName != string.Empty)
            {
            writer.WriteStartElement("Parameter");
            writer.WriteElementString("Name", parameterName);
            writer.WriteElementString("Type", parameterType);
            writer.WriteElementString("Description", parameterDescription);
            writer.WriteEndElement();  // Parameter
            }
         // Unlike the documentation copy, this Symbol ends without an Example element.
         writer.WriteEndElement();  // Symbol
         }
      #endregion

      /// <summary>
      /// Post usage event
      /// </summary>
      /// <param name="contextStrings"></param>
      public void SymbolUsageComplete (StringCollection contextStrings)
         {
         }

      /// <summary>
      /// Returns whether the symbol is the provided symbol set
      /// </summary>
      /// <param name="symbol"></param>
      /// <returns></returns>
      public bool ProvidesSymbol (string symbol)
         {
         // Ordinary string equality against the constant "Civil_Expression_Name", so the check is
         // case-sensitive and exact. PublishSymbols and GetListOfPublishSymbolSet work instead
         // with the localized CivilExpressionName text after ReplaceSpaces; the two names come
         // from different sources and need not be the same text.
         return (symbol == SymbolSet);
         }

      /// <summary>
      /// Retrieves method symbols for publishing.
      /// </summary>
      /// <param name="currentContext">The context to add the symbols to</param>
      /// <param name="contextObject">this reference (unused)</param>
      /// <param name="requiredSymbolSets">Symbol Sets to publish</param>
      public void PublishSymbols (ref ECContext currentContext, object contextObject, StringCollection requiredSymbolSets)
         {
         // A null requiredSymbolSets means no filter, and the symbols are published. Otherwise the
         // space-replaced localized CivilExpressionName must be one of the entries, so an empty
         // but non-null collection publishes nothing. contextObject is not consulted at all.
         if (requiredSymbolSets == null || requiredSymbolSets.Contains (ReplaceSpaces (StringLocalizer.Instance.GetLocalizedString ("CivilExpressionName"))))
            {
            // The namespace and its methods are added to the context the caller passed in, so they
            // are visible to expressions evaluated against that context afterwards.
            PublishCivilExpressionNameSymbols (ref currentContext);
            }
         }

      /// <summary>
      /// Get Civil Symbology Expression delegate functions that can be checked in the context.Find () call
      /// </summary>
      /// <returns></returns>
      public static void GetCivilExpressionNames (ref string namespaceSymbol, ref List<ExpressionFunctionDelegate> civilFunctions)
         {
         // Clear the list of functions saved off in the ECSymbolsHelperLocal helper class.
         CivilElementPropertiesSymbolsProvider.ECSymbolsHelperLocal.s_expressionsAndPaths.Clear ();

         // Add the methods to publish and retrieve. Also save off the function and its path in a dictionary.

         // StationStart(context, referenceElementName)
         namespaceSymbol = ReplaceSpaces (StringLocalizer.Instance.GetLocalizedString ("CivilExpressionName"));
         // Before this line, the shared s_expressionsAndPaths collection has been emptied and
         // namespaceSymbol set to the space-replaced localized namespace. From here on, every
         // function is registered twice. It is appended to the caller's civilFunctions under its
         // space-replaced localized name, and it is added to the shared collection under a
         // namespace-qualified key. civilFunctions is appended to and never cleared, so reusing
         // one list across calls repeats every entry, while the shared collection starts over on
         // each call.
         civilFunctions.Add (new ExpressionFunctionDelegate (ReplaceSpaces (StringLocalizer.Instance.GetLocalizedString ("StationStart")), new GetExpressionValueDelegate (StationStartInternal)));
         // The key prefix is the raw localized namespace text without ReplaceSpaces, while the
         // function part is space-replaced. For example, namespace text "Civil Expression" and
         // function text "Station Start" give the key "Civil Expression.Station_Start", whereas
         // namespaceSymbol would read "Civil_Expression".
         CivilElementPropertiesSymbolsProvider.ECSymbolsHelperLocal.s_expressionsAndPaths.Add (StringLocalizer.Instance.GetLocalizedString ("CivilExpressionName") + "." + ReplaceSpaces (StringLocalizer.Instance.GetLocalizedString ("StationStart")),
            new GetExpressionValueDelegate (StationStartInternal));

         // StationEnd(context, referenceElementName)
         civilFunctions.Add (new ExpressionFunctionDelegate (ReplaceSpaces (StringLocalizer.Instance.GetLocalizedString ("StationEnd")), new GetExpressionValueDelegate (StationEndInternal)));
         // StationEndInternal mirrors StationStartInternal; through this delegate, the string
         // argument is the reference element name.
         CivilElementPropertiesSymbolsProvider.ECSymbolsHelperLocal.s_expressionsAndPaths.Add (StringLocalizer.Instance.GetLocalizedString ("CivilExpressionName") + "." + ReplaceSpaces (StringLocalizer.Instance.GetLocalizedString ("StationEnd")),
            new GetExpressionValueDelegate (StationEndInternal));

         // OffsetStart(context, referenceElementName)
         civilFunctions.Add (new ExpressionFunctionDelegate (ReplaceSpaces (StringLocalizer.Instance.GetLocalizedString ("OffsetStart")), new GetExpressionValueDelegate (OffsetStartInternal)));
         // OffsetStartInternal falls back to the int 0 when given a null element, like the station
         // delegates above.
         CivilElementPropertiesSymbolsProvider.ECSymbolsHelperLocal.s_expressionsAndPaths.Add (StringLocalizer.Instance.GetLocalizedString ("CivilExpressionName") + "." + ReplaceSpaces (StringLocalizer.Instance.GetLocalizedString ("OffsetStart")),
            new GetExpressionValueDelegate (OffsetStartInternal));

         // OffsetEnd(context, referenceElementName)
         civilFunctions.Add (new ExpressionFunctionDelegate (ReplaceSpaces (StringLocalizer.Instance.GetLocalizedString ("OffsetEnd")), new GetExpressionValueDelegate (OffsetEndInternal)));
         CivilElementPropertiesSymbolsProvider.ECSymbolsHelperLocal.s_expressionsAndPaths.Add (StringLocalizer.Instance.GetLocalizedString ("CivilExpressionName") + "." + ReplaceSpaces (StringLocalizer.Instance.GetLocalizedString ("OffsetEnd")),
            new GetExpressionValueDelegate (OffsetEndInternal));

         // ElevationStart(context, referenceElementName)
         civilFunctions.Add (new ExpressionFunctionDelegate (ReplaceSpaces (StringLocalizer.Instance.GetLocalizedString ("ElevationStart")), new GetExpressionValueDelegate (ElevationStartInternal)));
         // Elevation delegates follow the same pattern: the reference element name is the
         // argument, and the default is 0.
         CivilElementPropertiesSymbolsProvider.ECSymbolsHelperLocal.s_expressionsAndPaths.Add (StringLocalizer.Instance.GetLocalizedString ("CivilExpressionName") + "." + ReplaceSpaces (StringLocalizer.Instance.GetLocalizedString ("ElevationStart")),
            new GetExpressionValueDelegate (ElevationStartInternal));

         // ElevationEnd(context, referenceElementName)
         civilFunctions.Add (new ExpressionFunctionDelegate (ReplaceSpaces (StringLocalizer.Instance.GetLocalizedString ("ElevationEnd")), new GetExpressionValueDelegate (ElevationEndInternal)));
         CivilElementPropertiesSymbolsProvider.ECSymbolsHelperLocal.s_expressionsAndPaths.Add (StringLocalizer.Instance.GetLocalizedString ("CivilExpressionName") + "." + ReplaceSpaces (StringLocalizer.Instance.GetLocalizedString ("ElevationEnd")),
            new GetExpressionValueDelegate (ElevationEndInternal));

         // StationEquationNameStart(context, referenceElementName)
         civilFunctions.Add (new ExpressionFunctionDelegate (ReplaceSpaces (StringLocalizer.Instance.GetLocalizedString ("StationEquationNameStart")), new GetExpressionValueDelegate (StationEquationNameStartInternal)));
         // Unlike the six numeric delegates before it, this one yields an empty string when the
         // element is null.
         CivilElementPropertiesSymbolsProvider.ECSymbolsHelperLocal.s_expressionsAndPaths.Add (StringLocalizer.Instance.GetLocalizedString ("CivilExpressionName") + "." + ReplaceSpaces (StringLocalizer.Instance.GetLocalizedString ("StationEquationNameStart")),
            new GetExpressionValueDelegate (StationEquationNameStartInternal));

         // StationEquationNameEnd(context, referenceElementName)
         civilFunctions.Add (new ExpressionFunctionDelegate (ReplaceSpaces (StringLocalizer.Instance.GetLocalizedString ("StationEquationNameEnd")), new GetExpressionValueDelegate (StationEquationNameEndInternal)));
         CivilElementPropertiesSymbolsProvider.ECSymbolsHelperLocal.s_expressionsAndPaths.Add (StringLocalizer.Instance.GetLocalizedString ("CivilExpressionName") + "." + ReplaceSpaces (StringLocalizer.Instance.GetLocalizedString ("StationEquationNameEnd")),
            new GetExpressionValueDelegate (StationEquationNameEndInternal));

         // Corridor_HorizontalAlignmentName(context)
         civilFunctions.Add (new ExpressionFunctionDelegate (ReplaceSpaces (StringLocalizer.Instance.GetLocalizedString ("Corridor_HorizontalAlignmentName")), new GetExpressionValueDelegate (Corridor_HorizontalAlignmentNameInternal)));
         // The three corridor name delegates ignore their string argument entirely, so callers may
         // pass anything, including null.
         CivilElementPropertiesSymbolsProvider.ECSymbolsHelperLocal.s_expressionsAndPaths.Add (StringLocalizer.Instance.GetLocalizedString ("CivilExpressionName") + "." + ReplaceSpaces (StringLocalizer.Instance.GetLocalizedString ("Corridor_HorizontalAlignmentName")),
            new GetExpressionValueDelegate (Corridor_HorizontalAlignmentNameInternal));

         // Corridor_VerticalAlignmentName(context)
         civilFunctions.Add (new ExpressionFunctionDelegate (ReplaceSpaces (StringLocalizer.Instance.GetLocalizedString ("Corridor_VerticalAlignmentName")), new GetExpressionValueDelegate (Corridor_VerticalAlignmentNameInternal)));
         CivilElementPropertiesSymbolsProvider.ECSymbolsHelperLocal.s_expressionsAndPaths.Add (StringLocalizer.Instance.GetLocalizedString ("CivilExpressionName") + "." + ReplaceSpaces (StringLocalizer.Instance.GetLocalizedString ("Corridor_VerticalAlignmentName")),
            new GetExpressionValueDelegate (Corridor_VerticalAlignmentNameInternal));

         // Corridor_CorridorName(context)
         civilFunctions.Add (new ExpressionFunctionDelegate (ReplaceSpaces (StringLocalizer.Instance.GetLocalizedString ("Corridor_Name")), new GetExpressionValueDelegate (Corridor_CorridorNameInternal)));
         // The display and key text come from the Corridor_Name localization key, while the target
         // is Corridor_CorridorNameInternal.
         CivilElementPropertiesSymbolsProvider.ECSymbolsHelperLocal.s_expressionsAndPaths.Add (StringLocalizer.Instance.GetLocalizedString ("CivilExpressionName") + "." + ReplaceSpaces (StringLocalizer.Instance.GetLocalizedString ("Corridor_Name")),
            new GetExpressionValueDelegate (Corridor_CorridorNameInternal));

         // Corridor_CorridorTemplateName(context, index)
         civilFunctions.Add (new ExpressionFunctionDelegate (ReplaceSpaces (StringLocalizer.Instance.GetLocalizedString ("Corridor_TemplateName")), new GetExpressionValueDelegate (Corridor_CorridorTemplateNameInternal)));
         // For template delegates the string argument is an index as text, for example "1";
         // non-integer text is read as index 0.
         CivilElementPropertiesSymbolsProvider.ECSymbolsHelperLocal.s_expressionsAndPaths.Add (StringLocalizer.Instance.GetLocalizedString ("CivilExpressionName") + "." + ReplaceSpaces (StringLocalizer.Instance.GetLocalizedString ("Corridor_TemplateName")),
            new GetExpressionValueDelegate (Corridor_CorridorTemplateNameInternal));

         // Corridor_CorridorTemplateDropStartStation(context, index)
         civilFunctions.Add (new ExpressionFunctionDelegate (ReplaceSpaces (StringLocalizer.Instance.GetLocalizedString ("Corridor_TemplateDropStartStation")), new GetExpressionValueDelegate (Corridor_CorridorTemplateDropStartStationInternal)));
         CivilElementPropertiesSymbolsProvider.ECSymbolsHelperLocal.s_expressionsAndPaths.Add (StringLocalizer.Instance.GetLocalizedString ("CivilExpressionName") + "." + ReplaceSpaces (StringLocalizer.Instance.GetLocalizedString ("Corridor_TemplateDropStartStation")),
            new GetExpressionValueDelegate (Corridor_CorridorTemplateDropStartStationInternal));

         // Corridor_CorridorTemplateDropEndStation(context, index)
         civilFunctions.Add (new ExpressionFunctionDelegate (ReplaceSpaces (StringLocalizer.Instance.GetLocalizedString ("Corridor_TemplateDropEndStation")), new GetExpressionValueDelegate (Corridor_CorridorTemplateDropEndStationInternal)));
         // The drop-end-station delegate follows the same index-as-text rule and defaults to an
         // empty string.
         CivilElementPropertiesSymbolsProvider.ECSymbolsHelperLocal.s_expressionsAndPaths.Add (StringLocalizer.Instance.GetLocalizedString ("CivilExpressionName") + "." + ReplaceSpaces (StringLocalizer.Instance.GetLocalizedString ("Corridor_TemplateDropEndStation")),
            new GetExpressionValueDelegate (Corridor_CorridorTemplateDropEndStationInternal));

         // SurfaceTemplate_TemplateName(context)
         civilFunctions.Add (new ExpressionFunctionDelegate (ReplaceSpaces (StringLocalizer.Instance.GetLocalizedString ("SurfaceTemplate_TemplateName")), new GetExpressionValueDelegate (SurfaceTemplate_TemplateNameInternal)));
         CivilElementPropertiesSymbolsProvider.ECSymbolsHelperLocal.s_expressionsAndPaths.Add (
            StringLocalizer.Instance.GetLocalizedString ("CivilExpressionName") + "." + ReplaceSpaces (
            StringLocalizer.Instance.GetLocalizedString ("SurfaceTemplate_TemplateName")),
            new GetExpressionValueDelegate (SurfaceTemplate_TemplateNameInternal));

         // SurfaceTemplate_TerrainName(context)
         civilFunctions.Add (new ExpressionFunctionDelegate (ReplaceSpaces (StringLocalizer.Instance.GetLocalizedString ("SurfaceTemplate_TerrainName")), new GetExpressionValueDelegate (SurfaceTemplate_TerrainNameInternal)));
         // Both surface template delegates ignore the argument and call the builder with an empty
         // list.
         CivilElementPropertiesSymbolsProvider.ECSymbolsHelperLocal.s_expressionsAndPaths.Add (StringLocalizer.Instance.GetLocalizedString ("CivilExpressionName") + "." + ReplaceSpaces (StringLocalizer.Instance.GetLocalizedString ("SurfaceTemplate_TerrainName")),
            new GetExpressionValueDelegate (SurfaceTemplate_TerrainNameInternal));

         // Element_Description(context)
         civilFunctions.Add (new ExpressionFunctionDelegate (ReplaceSpaces (StringLocalizer.Instance.GetLocalizedString ("Element_Description")), new GetExpressionValueDelegate (Element_DescriptionInternal)));
         // Through this delegate, an empty or null argument describes the element itself; a
         // non-negative index describes the element found at that index.
         CivilElementPropertiesSymbolsProvider.ECSymbolsHelperLocal.s_expressionsAndPaths.Add (StringLocalizer.Instance.GetLocalizedString ("CivilExpressionName") + "." + ReplaceSpaces (StringLocalizer.Instance.GetLocalizedString ("Element_Description")),
            new GetExpressionValueDelegate (Element_DescriptionInternal));

         // StationAtStartPoint(context)
         civilFunctions.Add (new ExpressionFunctionDelegate (ReplaceSpaces (StringLocalizer.Instance.GetLocalizedString ("StationAtStartPoint")), new GetExpressionValueDelegate (StationAtStartPointInternal)));
         // The station-at-point delegates map an empty argument to -1 and pass the resulting int
         // to the builder; with a null element they return null.
         CivilElementPropertiesSymbolsProvider.ECSymbolsHelperLocal.s_expressionsAndPaths.Add (StringLocalizer.Instance.GetLocalizedString ("CivilExpressionName") + "." + ReplaceSpaces (StringLocalizer.Instance.GetLocalizedString ("StationAtStartPoint")), new GetExpressionValueDelegate (StationAtStartPointInternal));

         // StationAtEndPoint(context)
         civilFunctions.Add (new ExpressionFunctionDelegate (ReplaceSpaces (StringLocalizer.Instance.GetLocalizedString ("StationAtEndPoint")), new GetExpressionValueDelegate (StationAtEndPointInternal)));
         CivilElementPropertiesSymbolsProvider.ECSymbolsHelperLocal.s_expressionsAndPaths.Add (StringLocalizer.Instance.GetLocalizedString ("CivilExpressionName") + "." + ReplaceSpaces (StringLocalizer.Instance.GetLocalizedString ("StationAtEndPoint")), new GetExpressionValueDelegate (StationAtEndPointInternal));

         // StationAtIntersectionPoint(context)
         civilFunctions.Add (new ExpressionFunctionDelegate (ReplaceSpaces (StringLocalizer.Instance.GetLocalizedString ("StationAtIntersectionPoint")), new GetExpressionValueDelegate (StationAtIntersectionPointInternal)));
         CivilElementPropertiesSymbolsProvider.ECSymbolsHelperLocal.s_expressionsAndPaths.Add (StringLocalizer.Instance.GetLocalizedString ("CivilExpressionName") + "." + ReplaceSpaces (StringLocalizer.Instance.GetLocalizedString ("StationAtIntersectionPoint")), new GetExpressionValueDelegate (StationAtIntersectionPointInternal));

         // MeshLength(context, pointName)
         civilFunctions.Add (new ExpressionFunctionDelegate (ReplaceSpaces (StringLocalizer.Instance.GetLocalizedString ("MeshLength")), new GetExpressionValueDelegate (MeshLength_Internal)));
         // For MeshLength the argument is a template point name, such as the documented "L-CBKT",
         // and is passed to the builder unparsed.
         CivilElementPropertiesSymbolsProvider.ECSymbolsHelperLocal.s_expressionsAndPaths.Add (StringLocalizer.Instance.GetLocalizedString ("CivilExpressionName") + "." + ReplaceSpaces (StringLocalizer.Instance.GetLocalizedString ("MeshLength")), new GetExpressionValueDelegate (MeshLength_Internal));
         }

      /// <summary>
      /// PublishCivilExpressionNameSymbols
      /// </summary>
      /// <param name="Context"></param>
      public void PublishCivilExpressionNameSymbols (ref ECContext Context)
         {
         // Create a namespace to contain all of the class's methods.
         string namespaceSymbol = ReplaceSpaces (StringLocalizer.Instance.GetLocalizedString ("CivilExpressionName"));
         // Looks the namespace up by its space-replaced localized name. The as-cast yields null
         // both when nothing is found and when a symbol of another kind already uses that name,
         // and either case leads to creating a fresh namespace.
         NamespaceSymbol namesSymbol = Context.Find (namespaceSymbol, false) as NamespaceSymbol;
         // When a namespace of this name already exists, the whole block is skipped. Repeated
         // calls on the same context therefore add nothing, and a same-named namespace created
         // elsewhere keeps only what it already contains, without these methods.
         if (namesSymbol == null)
            {
            // The new namespace gets its own child ECContext, and all methods below go into it
            // through NamedContext rather than into the outer Context.
            ECContext cNamesContext = new ECContext ();
            namesSymbol = new NamespaceSymbol (namespaceSymbol, cNamesContext);
            // The namespace is attached to the outer context before it is filled. It is populated
            // afterwards through namesSymbol.NamedContext, which holds the child context created
            // above.
            Context.AddSymbol (namesSymbol);

            // Create the range of methods that we can be called
            TypeIdentifier refTypeId = new TypeIdentifier (typeof (CivilExpressionNameSymbolsProvider)); // This is the class that the methods are defined in

            // StationStart(context, referenceElementName)
            Symbol civilStationStart = new StaticMethodWithContextSymbol ( ReplaceSpaces(StringLocalizer.Instance.GetLocalizedString("StationStart")), refTypeId, "StationStart");
            // Each StaticMethodWithContextSymbol pairs a space-replaced localized display name
            // with refTypeId, which identifies this class, and with the name of a public static
            // method given as a plain string. Renaming a method such as StationStart therefore
            // requires changing this string as well. Every bound method takes ECContext as its
            // first parameter.
            namesSymbol.NamedContext.AddSymbol (civilStationStart);

            // StationEnd(context, referenceElementName)
            Symbol civilCivilStationEnd = new StaticMethodWithContextSymbol ( ReplaceSpaces(StringLocalizer.Instance.GetLocalizedString("StationEnd")), refTypeId, "StationEnd");
            // The bound method name matches the C# method StationEnd exactly; only the local
            // variable name differs.
            namesSymbol.NamedContext.AddSymbol (civilCivilStationEnd);

            // OffsetStart(context, referenceElementName)
            Symbol civilOffsetStart = new StaticMethodWithContextSymbol ( ReplaceSpaces(StringLocalizer.Instance.GetLocalizedString("OffsetStart")), refTypeId, "OffsetStart");
            namesSymbol.NamedContext.AddSymbol (civilOffsetStart);

            // OffsetEnd(context, referenceElementName)
            Symbol civilOffsetEnd = new StaticMethodWithContextSymbol ( ReplaceSpaces(StringLocalizer.Instance.GetLocalizedString("OffsetEnd")), refTypeId, "OffsetEnd");
            namesSymbol.NamedContext.AddSymbol (civilOffsetEnd);

            // ElevationStart(context, referenceElementName)
            Symbol civilElevationStart = new StaticMethodWithContextSymbol ( ReplaceSpaces(StringLocalizer.Instance.GetLocalizedString("ElevationStart")), refTypeId, "ElevationStart");
            namesSymbol.NamedContext.AddSymbol (civilElevationStart);

            // ElevationEnd(context, referenceElementName)
            Symbol civilElevationEnd = new StaticMethodWithContextSymbol ( ReplaceSpaces(StringLocalizer.Instance.GetLocalizedString("ElevationEnd")), refTypeId, "ElevationEnd");
            namesSymbol.NamedContext.AddSymbol (civilElevationEnd);

            // StationEquationNameStart(context, referenceElementName)
            Symbol civilStationEquationNameStart = new StaticMethodWithContextSymbol ( ReplaceSpaces(StringLocalizer.Instance.GetLocalizedString("StationEquationNameStart")), refTypeId, "StationEquationNameStart");
            // StationEquationNameStart is bound here; its fallback result is text rather than a
            // number.
            namesSymbol.NamedContext.AddSymbol (civilStationEquationNameStart);

            // StationEquationNameEnd(context, referenceElementName)
            Symbol civilStationEquationNameEnd = new StaticMethodWithContextSymbol ( ReplaceSpaces(StringLocalizer.Instance.GetLocalizedString("StationEquationNameEnd")), refTypeId, "StationEquationNameEnd");
            namesSymbol.NamedContext.AddSymbol (civilStationEquationNameEnd);

            // Corridor_HorizontalAlignmentName(context)
            Symbol civilCorridor_HorizontalAlignmentName = new StaticMethodWithContextSymbol ( ReplaceSpaces(StringLocalizer.Instance.GetLocalizedString("Corridor_HorizontalAlignmentName")), refTypeId, "Corridor_HorizontalAlignmentName");
            namesSymbol.NamedContext.AddSymbol (civilCorridor_HorizontalAlignmentName);

            // Corridor_VerticalAlignmentName(context)
            Symbol civilCorridor_VerticalAlignmentName = new StaticMethodWithContextSymbol ( ReplaceSpaces(StringLocalizer.Instance.GetLocalizedString("Corridor_VerticalAlignmentName")), refTypeId, "Corridor_VerticalAlignmentName");
            namesSymbol.NamedContext.AddSymbol (civilCorridor_VerticalAlignmentName);

            // Corridor_CorridorName(context)
            Symbol civilCorridor_CorridorName = new StaticMethodWithContextSymbol ( ReplaceSpaces(StringLocalizer.Instance.GetLocalizedString("Corridor_Name")), refTypeId, "Corridor_CorridorName");
            // The display name comes from the Corridor_Name key while the bound method is
            // Corridor_CorridorName. The key and method name also differ for the three template
            // entries that follow.
            namesSymbol.NamedContext.AddSymbol (civilCorridor_CorridorName);

            // Corridor_CorridorTemplateName(context, index)
            Symbol civilCorridor_CorridorTemplateName = new StaticMethodWithContextSymbol ( ReplaceSpaces(StringLocalizer.Instance.GetLocalizedString("Corridor_TemplateName")), refTypeId, "Corridor_CorridorTemplateName");
            // The bound method takes an int index after the context, as in the documented
            // expression Corridor_Template_Name(1).
            namesSymbol.NamedContext.AddSymbol (civilCorridor_CorridorTemplateName);

            // Corridor_CorridorTemplateDropStartStation(context, index)
            Symbol civilCorridor_CorridorTemplateDropStartStation = new StaticMethodWithContextSymbol ( ReplaceSpaces(StringLocalizer.Instance.GetLocalizedString("Corridor_TemplateDropStartStation")), refTypeId, "Corridor_CorridorTemplateDropStartStation");
            namesSymbol.NamedContext.AddSymbol (civilCorridor_CorridorTemplateDropStartStation);

            // Corridor_CorridorTemplateDropEndStation(context, index)
            Symbol civilCorridor_CorridorTemplateDropEndStation = new StaticMethodWithContextSymbol ( ReplaceSpaces(StringLocalizer.Instance.GetLocalizedString("Corridor_TemplateDropEndStation")), refTypeId, "Corridor_CorridorTemplateDropEndStation");
            namesSymbol.NamedContext.AddSymbol (civilCorridor_CorridorTemplateDropEndStation);

            // SurfaceTemplate_TemplateName(context)
            Symbol civilSurfaceTemplate_TemplateName = new StaticMethodWithContextSymbol ( ReplaceSpaces(StringLocalizer.Instance.GetLocalizedString("SurfaceTemplate_TemplateName")), refTypeId, "SurfaceTemplate_TemplateName");
            namesSymbol.NamedContext.AddSymbol (civilSurfaceTemplate_TemplateName);

            // SurfaceTemplate_TerrainName(context)
            Symbol civilSurfaceTemplate_TerrainName = new StaticMethodWithContextSymbol ( ReplaceSpaces(StringLocalizer.Instance.GetLocalizedString("SurfaceTemplate_TerrainName")), refTypeId, "SurfaceTemplate_TerrainName");
            namesSymbol.NamedContext.AddSymbol (civilSurfaceTemplate_TerrainName);

            // Element_Description(context)
            Symbol civilElement_Description = new StaticMethodWithContextSymbol ( ReplaceSpaces(StringLocalizer.Instance.GetLocalizedString("Element_Description")), refTypeId, "Element_Description");
            // Element_Description is bound with no extra parameter, so expressions always get the
            // description of the context element itself.
            namesSymbol.NamedContext.AddSymbol (civilElement_Description);

            // StationAtStartPoint(context)
            Symbol civilStationAtStartPoint = new StaticMethodWithContextSymbol ( ReplaceSpaces(StringLocalizer.Instance.GetLocalizedString("StationAtStartPoint")), refTypeId, "StationAtStartPoint");
            namesSymbol.NamedContext.AddSymbol (civilStationAtStartPoint);

            // StationAtEndPoint(context)
            Symbol civilStationAtEndPoint = new StaticMethodWithContextSymbol ( ReplaceSpaces(StringLocalizer.Instance.GetLocalizedString("StationAtEndPoint")), refTypeId, "StationAtEndPoint");
            namesSymbol.NamedContext.AddSymbol (civilStationAtEndPoint);

            // StationAtIntersectionPoint(context)
            Symbol civilStationAtIntersectionPoint = new StaticMethodWithContextSymbol ( ReplaceSpaces(StringLocalizer.Instance.GetLocalizedString("StationAtIntersectionPoint")), refTypeId, "StationAtIntersectionPoint");
            // The three station-at-point methods bound here take only the context and always
            // request index -1 from the builder.
            namesSymbol.NamedContext.AddSymbol (civilStationAtIntersectionPoint);

            // MeshLength(context, pointName)
            Symbol civilMeshLength = new StaticMethodWithContextSymbol ( ReplaceSpaces(StringLocalizer.Instance.GetLocalizedString("MeshLength")), refTypeId, "MeshLength");
            // MeshLength is the last of 21 methods added here. That count matches the 21 delegates
            // in GetCivilExpressionNames and the 21 functions documented in DocumentSymbols, and a
            // new function needs an entry in all three lists.
            namesSymbol.NamedContext.AddSymbol (civilMeshLength);

            }
         }

      /// <summary>
      /// GetListOfPublishSymbolSet
      /// </summary>
      /// <returns></returns>
      public System.Collections.Generic.IList<string> GetListOfPublishSymbolSet ()
         {
         // A new list is built on each call, so callers may modify the result without affecting
         // later calls.
         List<string> symbolSets = new List<string>();
         // The single entry is the same space-replaced localized string that PublishSymbols
         // filters on, not the SymbolSet constant.
         symbolSets.Add (ReplaceSpaces (StringLocalizer.Instance.GetLocalizedString ("CivilExpressionName")));
         return symbolSets;
         }

      #region Publish the methods to the Expression Dialogs

      /// <summary>
      /// StationStart
      /// </summary>
      /// <param name="context"></param>
      /// <param name="referenceElementName"></param>
      /// <returns></returns>
      public static Object StationStart (ECContext context, string referenceElementName)
         {
         // A null name returns null before any element lookup, whereas a null element inside
         // StationStartInternal yields 0, so callers can see either null or 0 as the no-value
         // result. An empty string is not caught here and reaches the builder.
         if (referenceElementName == null)
            return null;
         // The Internal method is the same one GetCivilExpressionNames hands out as a delegate, so
         // the expression route and the delegate route share one computation once the element is
         // known.
         return StationStartInternal (GetElement (context), referenceElementName);
         }

      /// <summary>
      /// Wraps the reference element name in a one-item argument list and asks
      /// CivilExpressionBuilder for the StationStart value on elem. Whatever object the builder
      /// returns is passed back unchanged.
      /// </summary>
      internal static Object StationStartInternal (Element elem, string referenceElementName)
         {
         if (elem != null)
            {
            return CivilExpressionBuilder.GetCivilExpression (new List<object> () { referenceElementName }, CivilExpressionMethodType.StationStart, elem);
            }
         
         return 0;
         }

      /// <summary>
      /// StationEnd
      /// </summary>
      /// <param name="context"></param>
      /// <param name="referenceElementName"></param>
      /// <returns></returns>
      public static Object StationEnd (ECContext context, string referenceElementName)
         {
         // Same null-name rule as StationStart: a null name gives null, with no element lookup.
         if (referenceElementName == null)
            return null;
         return StationEndInternal (GetElement (context), referenceElementName);
         }

      /// <summary>
      /// The flow is identical to StationStartInternal; only the CivilExpressionMethodType differs,
      /// and that alone selects the end station.
      /// </summary>
      internal static Object StationEndInternal (Element elem, string referenceElementName)
         {
         if (elem != null)
            {
            return CivilExpressionBuilder.GetCivilExpression (new List<object> () { referenceElementName }, CivilExpressionMethodType.StationEnd, elem);
            }

         return 0;
         }

      /// <summary>
      /// OffsetStart
      /// </summary>
      /// <param name="context"></param>
      /// <param name="referenceElementName"></param>
      /// <returns></returns>
      public static Object OffsetStart (ECContext context, string referenceElementName)
         {
         // A null name yields null; otherwise OffsetStartInternal computes the offset from the
         // context element.
         if (referenceElementName == null)
            return null;
         return OffsetStartInternal (GetElement (context), referenceElementName);
         }

      /// <summary>
      /// The reference element name again travels as the single list item; only the method type
      /// distinguishes offsets from stations.
      /// </summary>
      internal static Object OffsetStartInternal (Element elem, string referenceElementName)
         {
         if (elem != null)
            {
            return CivilExpressionBuilder.GetCivilExpression (new List<object> () { referenceElementName }, CivilExpressionMethodType.OffsetStart, elem);
            }

         return 0;
         }

      /// <summary>
      /// OffsetEnd
      /// </summary>
      /// <param name="context"></param>
      /// <param name="referenceElementName"></param>
      /// <returns></returns>
      public static Object OffsetEnd (ECContext context, string referenceElementName)
         {
         if (referenceElementName == null)
            return null;
         return OffsetEndInternal (GetElement (context), referenceElementName);
         }

      /// <summary>
      /// End-offset variant; a null element gives the int 0, like the other numeric functions in
      /// this group.
      /// </summary>
      internal static Object OffsetEndInternal (Element elem, string referenceElementName)
         {
         if (elem != null)
            {
            return CivilExpressionBuilder.GetCivilExpression (new List<object> () { referenceElementName }, CivilExpressionMethodType.OffsetEnd, elem);
            }

         return 0;
         }

      /// <summary>
      /// ElevationStart
      /// </summary>
      /// <param name="context"></param>
      /// <param name="referenceElementName"></param>
      /// <returns></returns>
      public static Object ElevationStart (ECContext context, string referenceElementName)
         {
         if (referenceElementName == null)
            return null;
         return ElevationStartInternal (GetElement (context), referenceElementName);
         }

      /// <summary>
      /// Elevation at the start of the element, with the same one-item argument list and int 0
      /// default.
      /// </summary>
      internal static Object ElevationStartInternal (Element elem, string referenceElementName)
         {
         if (elem != null)
            {
            return CivilExpressionBuilder.GetCivilExpression (new List<object> () { referenceElementName }, CivilExpressionMethodType.ElevationStart, elem);
            }

         return 0;
         }

      /// <summary>
      /// ElevationEnd
      /// </summary>
      /// <param name="context"></param>
      /// <param name="referenceElementName"></param>
      /// <returns></returns>
      public static Object ElevationEnd (ECContext context, string referenceElementName)
         {
         if (referenceElementName == null)
            return null;
         return ElevationEndInternal (GetElement (context), referenceElementName);
         }

      /// <summary>
      /// Elevation at the end; apart from the method type, it is identical to
      /// ElevationStartInternal.
      /// </summary>
      internal static Object ElevationEndInternal (Element elem, string referenceElementName)
         {
         if (elem != null)
            {
            return CivilExpressionBuilder.GetCivilExpression (new List<object> () { referenceElementName }, CivilExpressionMethodType.ElevationEnd, elem);
            }

         return 0;
         }

      /// <summary>
      /// StationEquationNameStart
      /// </summary>
      /// <param name="context"></param>
      /// <param name="referenceElementName"></param>
      /// <returns></returns>
      public static Object StationEquationNameStart (ECContext context, string referenceElementName)
         {
         if (referenceElementName == null)
            return null;
         return StationEquationNameStartInternal (GetElement (context), referenceElementName);
         }

      /// <summary>
      /// Same argument handling as the numeric functions, but the default for a null element is an
      /// empty string rather than 0.
      /// </summary>
      internal static Object StationEquationNameStartInternal (Element elem, string referenceElementName)
         {
         if (elem != null)
            {
            return CivilExpressionBuilder.GetCivilExpression (new List<object> () { referenceElementName }, CivilExpressionMethodType.StationEquationNameStart, elem);
            }

         return "";
         }

      /// <summary>
      /// StationEquationNameEnd
      /// </summary>
      /// <param name="context"></param>
      /// <param name="referenceElementName"></param>
      /// <returns></returns>
      public static Object StationEquationNameEnd (ECContext context, string referenceElementName)
         {
         if (referenceElementName == null)
            return null;
         return StationEquationNameEndInternal (GetElement (context), referenceElementName);
         }

      /// <summary>
      /// End-side station equation name, with the same empty-string default as the start variant.
      /// </summary>
      internal static Object StationEquationNameEndInternal (Element elem, string referenceElementName)
         {
         if (elem != null)
            {
            return CivilExpressionBuilder.GetCivilExpression (new List<object> () { referenceElementName }, CivilExpressionMethodType.StationEquationNameEnd, elem);
            }

         return "";
         }
      
      #endregion

      #region Corridor Name Methods

      /// <summary>
      /// Corridor_HorizontalAlignmentName
      /// </summary>
      /// <param name="context"></param>
      public static Object Corridor_HorizontalAlignmentName (ECContext context)
         {
         // This function has no argument, so string.Empty fills the delegate-shaped second
         // parameter, and the Internal method ignores it.
         return Corridor_HorizontalAlignmentNameInternal (GetElement (context), string.Empty);
         }

      /// <summary>
      /// argument exists only to fit GetExpressionValueDelegate and is never read. The builder gets
      /// an empty argument list, and a null element yields an empty string.
      /// </summary>
      internal static Object Corridor_HorizontalAlignmentNameInternal (Element elem, string argument)
         {
         if (elem != null)
            {
            return CivilExpressionBuilder.GetCivilExpression (new List<object> (), CivilExpressionMethodType.Corridor_HorizontalAlignmentName, elem);
            }

         return "";
         }

      /// <summary>
      /// Corridor_VerticalAlignmentName
      /// </summary>
      /// <param name="context"></param>
      public static Object Corridor_VerticalAlignmentName (ECContext context)
         {
         return Corridor_VerticalAlignmentNameInternal (GetElement (context), string.Empty);
         }

      /// <summary>
      /// Vertical counterpart of the horizontal alignment name, with the same empty argument list
      /// and empty-string default.
      /// </summary>
      internal static Object Corridor_VerticalAlignmentNameInternal (Element elem, string argument)
         {
         if (elem != null)
            {
            return CivilExpressionBuilder.GetCivilExpression (new List<object> (), CivilExpressionMethodType.Corridor_VerticalAlignmentName, elem);
            }

         return "";
         }

      /// <summary>
      /// Corridor_CorridorName
      /// </summary>
      /// <param name="context"></param>
      public static Object Corridor_CorridorName (ECContext context)
         {
         return Corridor_CorridorNameInternal (GetElement (context), string.Empty);
         }

      /// <summary>
      /// Bound under the Corridor_Name display text; it calls the builder with the Corridor_Name
      /// method type.
      /// </summary>
      internal static Object Corridor_CorridorNameInternal (Element elem, string argument)
         {
         if (elem != null)
            {
            return CivilExpressionBuilder.GetCivilExpression (new List<object> (), CivilExpressionMethodType.Corridor_Name, elem);
            }

         return "";
         }

      /// <summary>
      /// Corridor_CorridorTemplateName
      /// </summary>
      /// <param name="context"></param>
      public static Object Corridor_CorridorTemplateName (ECContext context, int index)
         {
         // The int index is turned into text so it can pass through the string-based Internal
         // method shared with the delegate path, then parsed back. For any int the round trip is
         // exact; for example, 3 becomes "3" and then 3.
         return Corridor_CorridorTemplateNameInternal (GetElement (context), index.ToString ());
         }

      internal static Object Corridor_CorridorTemplateNameInternal (Element elem, string argument)
         {
         if (elem != null)
            {
            int intValue;
            // The TryParse result is not checked. Null, non-numeric text such as "abc", and
            // out-of-range text such as "99999999999" all leave intValue at 0, so they request
            // template index 0.
            Int32.TryParse (argument, out intValue);
            // The parsed int, not the original text, is what the builder receives as the single
            // list item.
            return CivilExpressionBuilder.GetCivilExpression (new List<object> () { intValue }, CivilExpressionMethodType.Corridor_TemplateName, elem);
            }

         return "";
         }

      /// <summary>
      /// Corridor_CorridorTemplateDropStartStation
      /// </summary>
      /// <param name="context"></param>
      public static Object Corridor_CorridorTemplateDropStartStation (ECContext context, int index)
         {
         // Same int-to-text-and-back path as Corridor_CorridorTemplateName.
         return Corridor_CorridorTemplateDropStartStationInternal (GetElement (context), index.ToString ());
         }

      internal static Object Corridor_CorridorTemplateDropStartStationInternal (Element elem, string argument)
         {
         if (elem != null)
            {
            int intValue;
            // Same parse rule: text that is not a valid int becomes index 0.
            Int32.TryParse (argument, out intValue);
            return CivilExpressionBuilder.GetCivilExpression (new List<object> () { intValue }, CivilExpressionMethodType.Corridor_TemplateDropStartStation, elem);
            }

         return "";
         }

      /// <summary>
      /// Element_Description
      /// </summary>
      /// <param name="context"></param>
      public static Object Element_Description (ECContext context)
         {
         // Always passes an empty argument, so the expression route always describes the context
         // element itself, never an indexed one.
         return Element_DescriptionInternal (GetElement (context), string.Empty);
         }

      internal static Object Element_DescriptionInternal (Element elem, string argument)
         {
         if (elem != null)
            {
            // An empty or null argument means no index was given, and -1 is substituted so that
            // the element-itself branch below is taken.
            if (string.IsNullOrEmpty (argument))
               {
               argument = "-1";
               }

            int intValue;
            // Non-empty text that does not parse also gives 0, which takes the index branch with
            // index 0 rather than the -1 branch.
            Int32.TryParse (argument, out intValue);

            ObjectKey description = null;
            // A negative index uses the ECObject key of elem itself. For example, argument ""
            // becomes "-1" and then -1, giving elem's key; argument "2" asks the builder for the
            // element at index 2.
            if (intValue < 0)
               {
               description = RepositoryConnectionManager.Instance.GetECObjectKey (elem);
               }
            else
               {
               // The builder is asked for the element at the given index using
               // Alignment_StationAtIndex. A result that is not an Element, including null, leaves
               // description null.
               var startPII = CivilExpressionBuilder.GetCivilExpression (new List<object> () { intValue }, CivilExpressionMethodType.Alignment_StationAtIndex, elem) as Element;
               if (startPII != null)
                  {
                  description = RepositoryConnectionManager.Instance.GetECObjectKey (startPII);
                  }
               }
            if (description != null)
               {
               // The key is resolved to an object in the manager's ObjectSpace, and that object's
               // description is returned, with 128 passed as the second argument to
               // GetDescriptionFromObject.
               return ObjectHandlerManager.Instance.GetDescriptionFromObject (ObjectHandlerManager.Instance.GetObjectFromObjectKey (ObjectHandlerManager.Instance.ObjectSpace, description), 128);
               }
            }

         // null here covers a null element, a key lookup that found nothing, and an index lookup
         // that produced no Element.
         return null;
         }
      
      #endregion

      #region Alignment Name(Path) Methods

      /// <summary>
      /// StationAtStartPoint
      /// </summary>
      /// <param name="context"></param>
      public static Object StationAtStartPoint (ECContext context)
         {
         // The empty argument is mapped to index -1 by the Internal method, so expressions always
         // take the default-index path.
         return StationAtStartPointInternal (GetElement (context), string.Empty);
         }

      internal static Object StationAtStartPointInternal (Element elem, string argument)
         {
         if (elem != null)
            {
            if (string.IsNullOrEmpty (argument))
               {
               // -1 is the default index when no argument text is supplied; unlike
               // Element_Description, it is not treated specially here and goes to the builder.
               argument = "-1";
               }
            
            int intValue;
            // Unparsable non-empty text yields 0 rather than -1.
            Int32.TryParse (argument, out intValue);

            // The index travels as a boxed int in a one-item list, together with the
            // StationAtStartPoint method type.
            return CivilExpressionBuilder.GetCivilExpression (new List<object> () { intValue }, CivilExpressionMethodType.StationAtStartPoint, elem);
            }

         // The default here is null, unlike the int 0 used by StationStart and the other
         // reference-element functions.
         return null;
         }
      #endregion

      #region Alignment ID (OA) Methods

      /// <summary>
      /// StationAtEndPoint
      /// </summary>
      /// <param name="context"></param>
      public static Object StationAtEndPoint (ECContext context)
         {
         // Same empty-argument path as StationAtStartPoint, ending at index -1.
         return StationAtEndPointInternal (GetElement (context), string.Empty);
         }

      internal static Object StationAtEndPointInternal (Element elem, string argument)
         {
         if (elem != null)
            {
            if (string.IsNullOrEmpty (argument))
               {
               argument = "-1";
               }

            int intValue;
            Int32.TryParse(argument, out intValue);

            // Identical to StationAtStartPointInternal apart from the StationAtEndPoint method
            // type.
            return CivilExpressionBuilder.GetCivilExpression (new List<object> () { intValue }, CivilExpressionMethodType.StationAtEndPoint, elem);
            }

         return null;
         }
      #endregion

      #region Alignment Intersection Methods

      /// <summary>
      /// StationAtIntersectionPoint
      /// </summary>
      /// <param name="context"></param>
      public static Object StationAtIntersectionPoint (ECContext context)
         {
         // Like the other station-at-point functions, it always requests index -1 through the
         // expression route.
         return StationAtIntersectionPointInternal (GetElement (context), string.Empty);
         }

      internal static Object StationAtIntersectionPointInternal (Element elem, string argument)
         {
         if (elem != null)
            {
            if (string.IsNullOrEmpty (argument))
               {
               argument = "-1";
               }

            int intValue;
            Int32.TryParse(argument, out intValue);

            // Only the method type differs from the start and end variants; a null element returns
            // null.
            return CivilExpressionBuilder.GetCivilExpression (new List<object> () { intValue }, CivilExpressionMethodType.StationAtIntersectionPoint, elem);
            }

         return null;
         }
      #endregion

      #region SurfaceOptions Methods

      /// <summary>
      /// Corridor_CorridorTemplateDropEndStation
      /// </summary>
      /// <param name="context"></param>
      public static Object Corridor_CorridorTemplateDropEndStation (ECContext context, int index)
         {
         // Same int-to-text path as the other template functions; this one is bound under the
         // drop-end-station display name.
         return Corridor_CorridorTemplateDropEndStationInternal (GetElement (context), index.ToString ());
         }

      internal static Object Corridor_CorridorTemplateDropEndStationInternal (Element elem, string argument)
         {
         if (elem != null)
            {
            int intValue;
            // Text that does not parse gives index 0, as in the other template methods.
            Int32.TryParse(argument, out intValue);
            return  CivilExpressionBuilder.GetCivilExpression (new List<object> () { intValue }, CivilExpressionMethodType.Corridor_TemplateDropEndStation, elem);
            }
         
         // The default is an empty string even though the documentation lists the result as a
         // number.
         return "";
         }

      /// <summary>
      /// SurfaceTemplate_TemplateName
      /// </summary>
      /// <param name="context"></param>
      public static Object SurfaceTemplate_TemplateName (ECContext context)
         {
         return SurfaceTemplate_TemplateNameInternal (GetElement (context), string.Empty);
         }

      internal static Object SurfaceTemplate_TemplateNameInternal (Element elem, string argument)
         {
         if (elem != null)
            {
            // No arguments are passed; the builder resolves the surface template name from elem
            // alone.
            return CivilExpressionBuilder.GetCivilExpression (new List<object> (), CivilExpressionMethodType.SurfaceTemplate_TemplateName, elem);
            }

         return "";
         }

      /// <summary>
      /// SurfaceTemplate_TerrainName
      /// </summary>
      /// <param name="context"></param>
      public static Object SurfaceTemplate_TerrainName (ECContext context)
         {
         return SurfaceTemplate_TerrainNameInternal (GetElement (context), string.Empty);
         }

      internal static Object SurfaceTemplate_TerrainNameInternal (Element elem, string argument)
         {
         if (elem != null)
            {
            // Same empty-argument call as the template name, selecting the terrain name instead.
            return CivilExpressionBuilder.GetCivilExpression (new List<object> (), CivilExpressionMethodType.SurfaceTemplate_TerrainName, elem);
            }

         return "";
         }


      #endregion

      #region Routines relating to Linear Geometry

      /// <summary>
      /// MeshLength
      /// </summary>
      /// <param name="context">This parameter is required for all expression functions. Just declare the context parameter as an ECContext and it will be filled in by the harness.</param>
      /// <param name="pointRef">Specifies the Template Point Name in string.</param>
      /// <returns>Double value specifying mesh element length.</returns>  
      public static Object MeshLength (ECContext context, string pointRef)
         {
         // pointRef is forwarded without a null check, unlike the reference-element functions, so
         // a null point name reaches the builder as a list containing null.
         return MeshLength_Internal (GetElement (context), pointRef);
         }

      /// <summary>
      /// Alignment_CurveInformation
      /// </summary>
      /// <param name="context"></param>
      /// <param name="index"></param>
      /// <param name="prop"></param>
      /// <returns></returns>
      public static Object Alignment_CurveInformation (Bentley.ECObjects.Expressions.ECContext context, int index, Bentley.ECObjects.Schema.IECProperty prop)
         {
         // index goes to text and back, as in the corridor template functions, and prop is passed
         // through unchanged.
         return Alignment_CurveInformation_Internal (GetElement (context), index.ToString (), prop);
         }

      /// <summary>
      /// Alignment_CurveInformation_Internal
      /// </summary>
      /// <param name="elem"></param>
      /// <param name="argument"></param>
      /// <param name="prop"></param>
      /// <returns></returns>
      internal static Object Alignment_CurveInformation_Internal (Element elem, string argument, IECProperty prop)
         {
         if (elem != null)
            {
            int intValue;
            // Text that does not parse gives index 0, so the builder is then asked for the element
            // at index 0.
            Int32.TryParse (argument, out intValue);
            // The element at the index is found with Alignment_StationAtIndex; any result that is
            // not an Element becomes null.
            var element = CivilExpressionBuilder.GetCivilExpression (new List<object> () { intValue }, CivilExpressionMethodType.Alignment_StationAtIndex, elem) as Element;
            // A null indexed element or a null prop skips both property reads, and the method ends
            // with an empty string.
            if (element != null && prop != null)
               {
               bool success;
               var value = CivilElementPropertiesSymbolsProvider.ECSymbolsHelperLocal.GetPropertyValue (element, prop, out success);
               // A value read from the indexed element is returned first. Otherwise the same
               // property is read from elem, and that second result is returned whether or not the
               // read succeeded.
               if (success)
                  return value;
               // else try to look it up on the original source
               return CivilElementPropertiesSymbolsProvider.ECSymbolsHelperLocal.GetPropertyValue (elem, prop, out success);
               }
            }
         return "";
         }

      internal static Object MeshLength_Internal (Element elem, string argument)
         {
         // The length property is fetched from the shared property table using a fixed quoted
         // path. This lookup runs before elem is checked, so it happens on every call, including
         // calls that end with the 0.0 default.
         IECProperty linearLengthProperty = CivilElementPropertiesSymbolsProvider.ECSymbolsHelperLocal.s_propertiesAndPaths
                     ["\"Civil Element Properties\".\"Geometry\".\"Element\".\"Read Only Linear Element\".\"Length\"()"];

         if (elem != null)
            {
            // The point name goes to the builder with the MeshLength method type, and the result
            // is used only if it is an Element.
            var geometryElement = CivilExpressionBuilder.GetCivilExpression (new List<object> () { argument }, CivilExpressionMethodType.MeshLength, elem) as Element;
            if (geometryElement != null)
               {
               bool success;
               // The Length property is read from the returned element; when success is false, the
               // method falls through to 0.0.
               var value = CivilElementPropertiesSymbolsProvider.ECSymbolsHelperLocal.GetPropertyValue (geometryElement, linearLengthProperty, out success);
               if (success)
                  return value;
               }
            }
         // The default is the double 0.0, unlike the int 0 used by the station, offset and
         // elevation functions, so callers may receive either boxed type as a zero.
         return 0.0;          // error as fallback
         
         }
      #endregion

      /// <summary>
      /// delegate function to return symbol expression functions
      /// </summary>
      public delegate Object GetExpressionValueDelegate (Element elem, string referenceElementName);

      /// <summary>
      /// Class to hold an instance of a civil expressions function delegate function
      /// </summary>
      public class ExpressionFunctionDelegate
         {
         /// <summary>
         /// Create a holder for a displayed expression name and its value function
         /// </summary>
         /// <param name="expressionDisplay"></param>
         /// <param name="getExpressionValue"></param>
         public ExpressionFunctionDelegate (string expressionDisplay, GetExpressionValueDelegate getExpressionValue)
            {
            // The display name is the space-replaced localized text used in
            // GetCivilExpressionNames. It is stored without a null check, and both fields are
            // public and writable, so a holder can be changed after construction.
            ExpressionDisplay = expressionDisplay;
            // The function's string argument means different things for different entries: a
            // reference element name, an index as text, or a template point name. Several
            // functions ignore it entirely.
            GetExpressionValue = getExpressionValue;
            }

         /// <summary>
         /// Displayed expression name
         /// </summary>
         public string ExpressionDisplay;

         /// <summary>
         /// Function returning the expression value
         /// </summary>
         public GetExpressionValueDelegate GetExpressionValue;
         }
      #endregion
      }    // CivilExpressionNameSymbolsProvider
   }  // namespace Bentley.RalmeNo.Objects.Presentation
