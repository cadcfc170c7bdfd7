using System;
using System.Collections;
using System.Collections.Generic;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using System.Xml;
using Bentley.RalmeNo.LinearGeometry;

namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner
{
    /// <summary>
    /// Static helpers shared by corridor rules. They find drops by station, collect point names,
    /// and read template components and subgrade surfaces from the drops' template XML.
    /// </summary>
    public class CorridorRuleHelpers
    {
        /// <summary>Retrieves a list of point names in the corridor.</summary>
        /// <param name="basecorridorRule">The corridor.</param>
        /// <param name="onlyGetSuperelevationPoints">Retrieve only points used for superelevation.</param>
        /// <param name="objectSpace"></param>
        /// <returns>A list of point names.</returns>
        public static IList GetSortedPointNames(BaseCorridorRule basecorridorRule, bool onlyGetSuperelevationPoints, IObjectSpace objectSpace)
        {
            // The dictionary keeps each name once and sorts the names with the default string
            // comparer. For example, names from two templates, {"B","A"} and {"A","C"}, give
            // "A","B","C".
            SortedDictionary<string, string> sortedPointNameDictionary = new SortedDictionary<string, string>();
            // A null rule gives an empty list instead of an exception.
            if (basecorridorRule != null)
            {
                //Iterate through each template drop in the corridor
                foreach (CorridorDrop cd in basecorridorRule.TemplateDrops)
                {
                    // Only TemplateDrop entries carry a template. Other corridor drops are skipped
                    // here.
                    TemplateDrop td = cd as TemplateDrop;
                    if (td != null)
                    {
                        List<string> templatePointNames = new List<string>(System.Linq.Enumerable.Cast<string>(TemplateHelpers.GetTemplatePointNames(td.Template.Value, onlyGetSuperelevationPoints)));
                        //Iterate through each point name and add the point to a SortedDictionary (we only
                        //want unique, non-repeating, sorted names)
                        foreach (string pointName in templatePointNames)
                        {
                            sortedPointNameDictionary[pointName] = pointName;
                        }
                    }
                }

                //Process no-build zone ends  
                CorridorRule corridorRule = basecorridorRule as CorridorRule;
                if (corridorRule != null)
                {
                    foreach (EndConditionExceptions endConditionException in corridorRule.EndConditionExceptions)
                    {
                        // Only override-left and override-right exceptions hold a template whose
                        // points join the list. Other modes add nothing.
                        if (endConditionException.Mode.Value == EndConditionExceptionsMode.OverrideLeft ||
                            endConditionException.Mode.Value == EndConditionExceptionsMode.OverrideRight)
                        {
                            List<string> templatePointNames = new List<string>(System.Linq.Enumerable.Cast<string>(TemplateHelpers.GetTemplatePointNames(endConditionException.Value, onlyGetSuperelevationPoints)));
                            foreach (string pointName in templatePointNames)
                            {
                                sortedPointNameDictionary[pointName] = pointName;
                            }
                        }
                    }
                }

                //If we didn't get any points use the pointnames in the template without superelevation
                if (sortedPointNameDictionary.Count == 0 & onlyGetSuperelevationPoints && objectSpace != null)
                {
                    return GetSortedPointNames(basecorridorRule, false, objectSpace);
                }
            }
            return new List<string>(sortedPointNameDictionary.Keys);
        }

        /// <summary>
        /// Returns a TemplateDrop whose interval spans the input station,
        /// or null if no TemplateDrop can be found to cover this station.
        /// </summary>
        /// <param name="baseCorridorRule"></param>
        /// <param name="station"></param>
        /// <returns></returns>
        public static TemplateDrop FindTemplateDrop(BaseCorridorRule baseCorridorRule, double station)
        {
            return FindTemplateDrop( baseCorridorRule, station, TemplateDropSearchMethod.Default );
        }

        /// <summary>
        /// Returns a TemplateDrop whose interval spans the input station,
        /// or null if no TemplateDrop can be found to cover this station.
        /// </summary>
        /// <param name="baseCorridorRule"></param>
        /// <param name="station"></param>
        /// <returns></returns>
        public static TemplateDrop FindTemplateDrop( BaseCorridorRule baseCorridorRule, double station, TemplateDropSearchMethod searchMethod )
        {
            // Attempt Default first
            foreach( CorridorDrop drop in baseCorridorRule.TemplateDrops )
            {
                // Only consider stationing drops, not ranged drops.
                TemplateDrop td = drop as TemplateDrop;

                // A drop with an interval of zero or less is not a stationing drop and is never
                // returned, in any search mode.
                if( td != null && 0 < td.Interval )
                {
                    // Determine if this drop spans the input station, accounting for true distance comparison rounding.
                    if( td.StartStation < station || ComparisonHelpers.DistancesNearEqual( td.StartStation, station ) )
                        if( td.StopStation > station || ComparisonHelpers.DistancesNearEqual( td.StopStation, station ) )
                            return td;
                }
            }

            // Expand criteria if option is set.
            if( searchMethod == TemplateDropSearchMethod.IncludeFirstSubsequentDrop || searchMethod == TemplateDropSearchMethod.IncludeFirstPreviousDrop )
            {
                // The drops are copied into a list so they can be sorted without reordering the
                // rule's own collection.
                List<CorridorDrop> CorridorDrops = new List<CorridorDrop>();
                foreach( CorridorDrop item in baseCorridorRule.TemplateDrops )
                    CorridorDrops.Add( item );

                if( searchMethod == TemplateDropSearchMethod.IncludeFirstSubsequentDrop )
                {
                    // After sorting by start station, the first drop that starts after the station
                    // is the nearest following one. With drops starting at 50, 300 and 500 and
                    // station 250, the drop starting at 300 is returned.
                    CorridorDrops.Sort( CompareDropsByStart );

                    // Find first appropriate drop
                    foreach( CorridorDrop drop in CorridorDrops )
                    {
                        TemplateDrop td = drop as TemplateDrop;

                        if( td != null && 0 < td.Interval && station < td.StartStation )
                            return td;
                    }
                }
                else // searchMethod == TemplateDropSearchMethod.IncludeFirstPreviousDrop
                {
                    // After sorting by stop station, walking backwards finds the drop that ends
                    // latest before the station. With drops ending at 100, 200 and 400 and station
                    // 250, the drop ending at 200 is returned.
                    CorridorDrops.Sort( CompareDropsByStop );

                    for( int dropIndex = CorridorDrops.Count - 1; dropIndex >= 0; dropIndex-- )
                    {
                        TemplateDrop td = CorridorDrops[ dropIndex ] as TemplateDrop;

                        if( td != null && 0 < td.Interval )
                        {
                            // This test is strict, with no tolerance, unlike the covering test
                            // above.
                            if( station > td.StopStation )
                                return td;
                        }
                    }
                }
            }

            return null;
        }

        enum CompareStation
        {
            Start,
            Stop,
        }

        /// <summary>
        /// Comparison function for sorting corridor drops by their start or stop station.
        /// </summary>
        /// <param name="a"></param>
        /// <param name="b"></param>
        /// <returns></returns>
        static int CompareDropsByStation( CorridorDrop a, CorridorDrop b, CompareStation compareStation )
        {
            if( a == null && b == null ) return 0;
            if( a == null ) return -1;
            if( b == null ) return 1;

            double aStation, bStation;

            if( compareStation == CompareStation.Start )
            {
                aStation = a.StartStation;
                bStation = b.StartStation;
            }
            else
            {
                // CompareStation.Stop
                aStation = a.StopStation;
                bStation = b.StopStation;
            }

            // Equal stations return 0. List.Sort is not stable, so drops with equal stations may
            // end up in any order.
            if( aStation < bStation )
                return -1;

            if( aStation > bStation )
                return 1;

            return 0;
        }

        /// <summary>
        /// Comparison function for finding the corridor Drop that compares by its start station 
        /// to another corridor drop's station.
        /// </summary>
        /// <param name="a"></param>
        /// <param name="b"></param>
        /// <returns></returns>
        static int CompareDropsByStart( CorridorDrop a, CorridorDrop b )
        {
            return CompareDropsByStation( a, b, CompareStation.Start );
        }

        /// <summary>
        /// Comparison function for finding the corridor Drop that compares by its stop station 
        /// to another corridor drop's station.
        /// </summary>
        /// <param name="a"></param>
        /// <param name="b"></param>
        /// <returns></returns>
        static int CompareDropsByStop(CorridorDrop a, CorridorDrop b)
        {
            return CompareDropsByStation( a, b, CompareStation.Stop );
        }
        
        /// <summary>
        /// Gets the corridor drops and their generated template components in the input corridor rule
        /// </summary>
        /// <param name="baseCorridorRule">the corridor rule that contains the information about the corridor and template drops(corridor drops)</param>
        /// <param name="objectSpace">the system state objectspace</param>
        /// <returns>a key value pair list, where the key is the template drop sync id and the value is a generated
        /// template drop out put</returns>
        public static SortedList<string,CorridorDropWithTemplateComponents> GetCorridorDropTemplateComponents(BaseCorridorRule baseCorridorRule, IObjectTracker objectSpace)
        {
            //Initialize return value
            SortedList<string,CorridorDropWithTemplateComponents> templateDropsList = new SortedList<string,CorridorDropWithTemplateComponents>();
            //check for null
            if (baseCorridorRule == null)
                return templateDropsList;

            //interate for each corridor drop
            foreach (CorridorDrop drop in baseCorridorRule.TemplateDropList)
            {
                CorridorDropWithTemplateComponents corridorDropComponents = new CorridorDropWithTemplateComponents(drop);
                // Keys are upper-cased SyncId strings. SortedList.Add throws if two drops produce
                // the same key.
                templateDropsList.Add(drop.SyncId.ToString().ToUpper(),corridorDropComponents);
                
                TemplateDrop templateDrop = drop as TemplateDrop;
                if (templateDrop != null)
                {
                    XmlDocument templateDoc = new XmlDocument();
                    // The drop writes its own XML into the new document. The code expects a
                    // TemplateDrop root element with a Template child, and a missing element ends
                    // in a null reference.
                    templateDrop.GetXml(templateDoc, templateDoc);

                    XmlNode templateRootNode = templateDoc.SelectSingleNode("TemplateDrop");
                    XmlNode templateNode = templateRootNode.SelectSingleNode("Template");
                    corridorDropComponents.AddTemplate(templateNode);
                }

                Transition transition = drop as Transition;
                if (transition != null)
                {
                    XmlDocument templateDoc = new XmlDocument();

                    // A transition stores its XML as a fragment string. The code expects a
                    // Transition root element containing TransitionTemplate and TransitionLine
                    // elements.
                    templateDoc.LoadXml(transition.XMLFragment.Value);
                    XmlNode templateRootNode = templateDoc.SelectSingleNode("Transition");
                    XmlNode transitionTemplateNode = templateRootNode.SelectSingleNode("TransitionTemplate");
                    List<string> transitionLines = new List<string>();
                    // The order of the TransitionLine elements matters. Vertex names in the
                    // transition template are integer indexes into this list.
                    foreach (XmlNode node in templateRootNode.SelectNodes("TransitionLine"))
                    {
                        string transitionLineName = node.Attributes["name"].Value;
                        transitionLines.Add(transitionLineName);
                    }
                    corridorDropComponents.AddTransitionTemplate(transitionTemplateNode,transitionLines);
                }
            }
            return templateDropsList;
        }

        /// <summary>
        /// Gets the corridor drops and their generated template components in the input corridor rule
        /// </summary>
        /// <param name="baseCorridorRule">the corridor rule that contains the information about the corridor and template drops(corridor drops)</param>
        /// <param name="objectSpace">the system state objectspace</param>
        /// <returns>a key value pair list, where the key is the template drop sync id and the value is a generated
        /// template drop out put</returns>
        public static SortedList<string, CorridorDropWithAltSurfaces> GetCorridorDropAltSurfaceComponents(BaseCorridorRule baseCorridorRule, IObjectTracker objectSpace)
        {
            //Initialize return value
            SortedList<string, CorridorDropWithAltSurfaces> templateDropsList = new SortedList<string, CorridorDropWithAltSurfaces>();
            //check for null
            if (baseCorridorRule == null)
                return templateDropsList;

            //interate for each corridor drop
            foreach (CorridorDrop drop in baseCorridorRule.TemplateDropList)
            {
                // Same layout as GetCorridorDropTemplateComponents, but it collects subgrade
                // surfaces from the template points instead of components.
                CorridorDropWithAltSurfaces corridorDropComponents = new CorridorDropWithAltSurfaces(drop);
                templateDropsList.Add(drop.SyncId.ToString().ToUpper(), corridorDropComponents);

                TemplateDrop templateDrop = drop as TemplateDrop;
                if (templateDrop != null)
                {
                    XmlDocument templateDoc = new XmlDocument();
                    templateDrop.GetXml(templateDoc, templateDoc);

                    XmlNode templateRootNode = templateDoc.SelectSingleNode("TemplateDrop");
                    XmlNode templateNode = templateRootNode.SelectSingleNode("Template");

                    corridorDropComponents.AddTemplateAltSurfaces(templateNode);
                }

                Transition transition = drop as Transition;
                if (transition != null)
                {
                    XmlDocument templateDoc = new XmlDocument();

                    templateDoc.LoadXml(transition.XMLFragment.Value);
                    XmlNode templateRootNode = templateDoc.SelectSingleNode("Transition");
                    XmlNode transitionTemplateNode = templateRootNode.SelectSingleNode("TransitionTemplate");
                    corridorDropComponents.AddTemplateAltSurfaces(transitionTemplateNode);
                }
            }
            return templateDropsList;
        }

        /// <summary>
        /// Returns the corridorAltSurfaceName which tells the clipping bounadry name for the corridor transient model and templatedrops transient model
        /// </summary>
        /// <param name="corridorName">corridor name</param>
        /// <param name="terrainModelName">terrain model name</param>
        /// <returns>corridorAltSurfaceName,which is a unique name</returns>
        public static string CreateCorridorAltSurfaceName(string corridorName, string terrainModelName)
        {
            // The corridor name and the terrain model name are joined with a dot. For example,
            // "Main" and "Subbase" give "Main.Subbase".
            return corridorName + "." + terrainModelName;
        }

        /// <summary>
        /// Returns a key value pair list of the final 3d linear entities used by the corridor,where the key is the name of the linear entity
        /// and the value is the linear entity
        /// </summary>
        /// <param name="corridor"></param>
        /// <returns></returns>
        public static SortedList<string,LinearEntity3d> GetCorridorFinalLinearEntity3dsByName(Corridor corridor)
        {
            SortedList<string,LinearEntity3d> final3dLinearEntities = new SortedList<string,LinearEntity3d>();
            
            //get the final 3d linear entities
            List<LinearEntity3d> finalEntities = new List<LinearEntity3d>(corridor.GetFinalLinearEntities());
            foreach(LinearEntity3d entity3d in finalEntities)
            {
                // Null and unnamed entities are skipped. A repeated name makes SortedList.Add
                // throw.
                if (entity3d != null && !string.IsNullOrEmpty(entity3d.Name))
                {
                    final3dLinearEntities.Add(entity3d.Name, entity3d);
                }
            }
            return final3dLinearEntities;
        }

        /// <summary>
        /// Defines the number of drops in the rule and ghe corresponding template generated components
        /// </summary>
        public class CorridorDropWithTemplateComponents
        {
            CorridorDrop drop; //sorted list key is CorridorDrop.SyncId.ToString().ToUpper()
            SortedList<string, TemplateComponent> templateComponentsList = new SortedList<string, TemplateComponent>(); // TemplateComponent.Name.ToUpper()

            public CorridorDropWithTemplateComponents(CorridorDrop corridorDrop)
            {
                drop = corridorDrop;
            }

            public CorridorDrop CorridorDrop
            {
                get{return drop;}
            }
            public SortedList<string, TemplateComponent> TemplateComponentsList
            {
                get{return templateComponentsList;}
            }

            public void AddTemplate(XmlNode templateNode)
            {
                AddTemplateComponents(templateNode, false, null);
            }

            public void AddTransitionTemplate(XmlNode transitionTemplateNode, List<string> transitionLines)
            {
                AddTemplateComponents(transitionTemplateNode, true, transitionLines);
            }

            /// <summary>
            /// The components node is optional; without it the list stays empty.
            /// </summary>
            private void AddTemplateComponents(XmlNode templateNode, bool isTransition, List<string> transitionLines)
            {
                XmlNode componentsNode = templateNode.SelectSingleNode("Components");
                if (componentsNode != null)
                {
                    XmlNodeList componentList = componentsNode.SelectNodes("Component");
                    if (componentList != null)
                    {
                        XmlDocument templateDoc = new XmlDocument();
                        // The node is reloaded into its own document so the point-to-feature
                        // lookup sees only this template.
                        templateDoc.LoadXml(templateNode.OuterXml);
                        Dictionary<string, string> pointNameFeatureNameList = TemplateHelpers.GetPointNameFeatureNameList(templateDoc);
                        foreach (XmlNode componentNode in componentList)
                        {
                            TemplateComponent templateComponent = new TemplateComponent(componentNode.Attributes["name"].Value);
                            // Components are keyed by name. A repeated component name makes Add
                            // throw.
                            templateComponentsList.Add(templateComponent.Name, templateComponent);
                            XmlNodeList vertexNodes = componentNode.SelectNodes("Vertex");
                            if (vertexNodes != null)
                            {
                                foreach (XmlNode vertexNode in vertexNodes)
                                {
                                    // A plain template vertex names a point, which is mapped to
                                    // its feature name. A transition vertex instead holds an
                                    // integer index into transitionLines, so an index outside the
                                    // list throws.
                                    if (!isTransition)
                                    {
                                        string featureName = TemplateHelpers.GetFeatureName(pointNameFeatureNameList,vertexNode.Attributes["name"].Value);
                                        templateComponent.FeatureNames.Add(featureName);
                                    }
                                    else
                                    {
                                        // Convert.ToInt32 throws if the vertex name is not an
                                        // integer.
                                        int transitionLineIndex = Convert.ToInt32(vertexNode.Attributes["name"].Value);
                                        templateComponent.FeatureNames.Add(transitionLines[transitionLineIndex]);
                                    }
                                }
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Defines the drops in the rule and the corresponding template alternate surfaces
        /// </summary>
        public class CorridorDropWithAltSurfaces
        {
            CorridorDrop drop; //sorted list key is CorridorDrop.SyncId.ToString().ToUpper()
            SortedList<string, TemplateAltSurface> templateAltSurfacesList = new SortedList<string, TemplateAltSurface>(); // TemplateAltSurface

            public CorridorDropWithAltSurfaces(CorridorDrop corridorDrop)
            {
                drop = corridorDrop;
            }

            public CorridorDrop CorridorDrop
            {
                get { return drop; }
            }
            public SortedList<string, TemplateAltSurface> TemplateAltSurfacesList
            {
                get { return templateAltSurfacesList; }
            }

            /// <summary>
            /// Every point element must have the name, includeInSubgrade, subgradeName and x
            /// attributes. A missing one ends in a null reference.
            /// </summary>
            public void AddTemplateAltSurfaces(XmlNode templateNode)
            {
                XmlNode pointsNode = templateNode.SelectSingleNode("Points");
                if (pointsNode != null)
                {
                    XmlNodeList pointList = pointsNode.SelectNodes("Point");
                    if (pointList != null)
                    {
                        foreach (XmlNode pointNode in pointList)
                        {
                            string name = pointNode.Attributes["name"].Value;
                            bool isOnSubGradeLayer = System.Convert.ToBoolean(pointNode.Attributes["includeInSubgrade"].Value);
                            string subGradeName = pointNode.Attributes["subgradeName"].Value;
                            double offset = System.Convert.ToDouble(pointNode.Attributes["x"].Value, System.Globalization.CultureInfo.InvariantCulture);
                            // A point counts only when it is flagged for the subgrade and has a
                            // non-empty subgrade name.
                            if (isOnSubGradeLayer && !string.IsNullOrEmpty(subGradeName))
                            {
                                TemplateAltSurface altSurface = null;
                                // Points that share a subgrade name go into one surface, named
                                // from the target corridor's name and the subgrade name.
                                string corridorAltSurfaceName = CorridorRuleHelpers.CreateCorridorAltSurfaceName(drop.BaseCorridorRule.TargetCorridor.Name, subGradeName);
                                // A key that is present but holds null is also rebuilt. In that
                                // case Add throws, because the key already exists.
                                if( !templateAltSurfacesList.TryGetValue(corridorAltSurfaceName, out altSurface) ||  altSurface == null)
                                {
                                    altSurface = new TemplateAltSurface(corridorAltSurfaceName);
                                    templateAltSurfacesList.Add(altSurface.Name, altSurface);
                                }
                                altSurface.AddFeatureName(name,offset);
                            }
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Contains template component information as the name of the component and all its vertex feature names 
        /// </summary>
        public class TemplateComponent
        {
            string name; //the name of the component
            List<string> featureNames = new List<string>(); //all the feature names for all the vertexes of the component
        
            public TemplateComponent(string componentName)
            {
                name = componentName;

            }
            public void AddFeatureName(string featureName)
            {
                featureNames.Add(featureName);
            }
            public string Name
            {
                get { return name; }
            }
            public List<string> FeatureNames
            {
                get{return featureNames;}
            }
        }

        class AltSurfaceFeature: IComparable
        {
            string name;
            double offset;
            public AltSurfaceFeature(string featureName, double offsetFromHorizontal)
            {
                name = featureName;
                offset = offsetFromHorizontal;
            }

            public string Name
            {
                get { return name; }
            }
            public double Offset
            {
                get { return offset; }
            }
            #region IComparable Members

            /// <summary>
            /// Orders features by offset alone. Names play no part, and equal offsets compare as
            /// equal.
            /// </summary>
            public int CompareTo(object obj)
            {
                AltSurfaceFeature feature = obj as AltSurfaceFeature;
                if (offset < feature.offset)
                {
                    return -1;
                }
                if (offset > feature.offset)
                {
                    return 1;
                }
                return 0;
            }

            #endregion
        }

        /// <summary>
        /// Contains an alternate surface name and its feature names, sorted by offset
        /// </summary>
        public class TemplateAltSurface
        {
            string name; //the name of the alternate surface
            List<AltSurfaceFeature> featureNames = new List<AltSurfaceFeature>(); //the features of the alternate surface

            public TemplateAltSurface(string altSurfaceName)
            {
                name = altSurfaceName;

            }
            public void AddFeatureName(string featureName,double offset)
            {
                featureNames.Add(new AltSurfaceFeature(featureName,offset));
                // The list is re-sorted after every add, so FeatureNames is always in ascending
                // offset order. For example, offsets 3.5, -2 and 0 come out as -2, 0, 3.5.
                featureNames.Sort();
            }
            public string Name
            {
                get { return name; }
            }

            /// <summary>
            /// Builds a new list on every call, so changes made to the returned list never reach
            /// the surface.
            /// </summary>
            public List<string> FeatureNames
            {
                get
                {
                    List<string> names = new List<string>(featureNames.Count);
                    foreach (AltSurfaceFeature feature in featureNames)
                    {
                        names.Add(feature.Name);
                    }
                    return names;
                }
            }
        }

        /// <summary>
        /// Default returns only a drop that covers the station. The other two modes fall back to
        /// the nearest following or previous drop.
        /// </summary>
        public enum TemplateDropSearchMethod
        {
            Default,
            IncludeFirstSubsequentDrop,
            IncludeFirstPreviousDrop,
        }
    }
}
