/*
 * Reads sign post options from the Peltelin.Signs.xml settings document. These are post
 * definitions keyed by installation, mounting, state and sign type, the state symbology entries
 * that are switched on, and the default post properties. The parameterless constructor creates and
 * loads its own document, while the other constructor shares a document the caller has already
 * loaded. Each query runs XPath against that document on every call and caches nothing. postDefs
 * and postSymbologies are holders the caller fills; GetPostLayer reads postSymbologies, so it must
 * be assigned first, for example from GetPostLayers. Every query catches its own exceptions and
 * signals failure through its return value.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using System.Xml.XPath;

namespace SignsCommon
{
    public class PeltelinSignsXmlPosts
    {
        /// <summary>
        /// Parent of the per-state symbology elements. Each child's element name is the state name,
        /// and its set, layer and key attributes are read by GetPostLayers and GetPostStates.
        /// </summary>
        public const string Path_State_Symbology = "ApplicationSettings/StateSymbology";

        public PeltelinSignsXmlDocument peltelinXmlDoc { get; set; }
        public Dictionary<string, string> postSymbologies { get; set; }
        public List<PostDef> postDefs { get; set; }

        /// <summary>
        /// Runs the checks in order and stops at the first that fails, writing a message to the
        /// console. Failure is not reported to the caller in any other way, so later queries on the
        /// object fail and return null or empty results.
        /// </summary>
        public PeltelinSignsXmlPosts()
        {
            peltelinXmlDoc = new PeltelinSignsXmlDocument();

            if (!peltelinXmlDoc.IsDocPathFound())
            {
                Console.WriteLine("Unable to find and load Peltelin.Signs.xml");
            }
            else
            {
                if (!peltelinXmlDoc.LoadPeltelinSignsXmlDocument())
                    Console.WriteLine("Unable to load Peltelin.Signs.xml");
                else
                {
                    if (!peltelinXmlDoc.IsValidPeltelinSignsXmlDocument())
                        Console.WriteLine("Incorrect format. Root node [ApplicationSettings] is missing.");
                    else
                    {
                        if (!peltelinXmlDoc.IsPeltelinSignsXmlDocLoaded())
                            Console.WriteLine("Peltelin.Signs.xml did not load.");
                    }
                }
            }
        }

        /// <summary>
        /// Shares the given document instead of loading another. No checks run, so the caller must
        /// pass a document that is already loaded.
        /// </summary>
        public PeltelinSignsXmlPosts(PeltelinSignsXmlDocument _peltelinXmlDoc)
        {
            peltelinXmlDoc = _peltelinXmlDoc;
        }

        public List<PostDef> GetPostDefs()
        {
            List<PostDef> defs = null;

            try
            {
                defs = new List<PostDef>();

                // Selects every PayItem at exactly this nesting depth; PayItem elements anywhere
                // else in the file are not returned.
                XmlNodeList nodeList = peltelinXmlDoc.PeltelinSignsXmlDoc.SelectNodes("ApplicationSettings/SignPosts/Options/InstallationMethod/Mounting/State/SignType/PayItem");
                {
                    foreach (XmlNode payitem in nodeList)
                    {

                        int area = 0;

                        PostDef postDef = new PostDef();
                        // A missing attribute gives null here and the .Value access throws, so one
                        // incomplete PayItem makes the whole call return null instead of skipping
                        // that item.
                        postDef.PayItem = payitem.Attributes["name"].Value;
                        postDef.PayName = payitem.Attributes["pay_name"].Value;
                        postDef.Option = payitem.Attributes["option"].Value;
                        postDef.BlockName = payitem.Attributes["block_name"].Value;
                        // The one variable receives all four parses. Text that is not a whole
                        // number, such as "12.5" or an empty string, becomes 0.
                        postDef.AreaMin = int.TryParse(payitem.Attributes["area_min"].Value, out area) ? area : 0;
                        postDef.AreaMax = int.TryParse(payitem.Attributes["area_max"].Value, out area) ? area : 0;
                        postDef.WidthMin = int.TryParse(payitem.Attributes["width_min"].Value, out area) ? area : 0;
                        postDef.WidthMax = int.TryParse(payitem.Attributes["width_max"].Value, out area) ? area : 0;
                        postDef.AreaMinType = payitem.Attributes["area_min_type"].Value;
                        postDef.AreaMaxType = payitem.Attributes["area_max_type"].Value;
                        postDef.WidthMinType = payitem.Attributes["width_min_type"].Value;
                        postDef.WidthMaxType = payitem.Attributes["width_max_type"].Value;
                        postDef.LengthCode = payitem.Attributes["length_code"].Value;
                        postDef.AreaCode = payitem.Attributes["area_code"].Value;

                        // Walks up the fixed nesting (SignType, State, Mounting, then
                        // InstallationMethod) and takes each ancestor's name attribute.
                        XmlNode node = payitem.ParentNode;
                        postDef.SignType = node.Attributes["name"].Value;
                        node = node.ParentNode;
                        postDef.State = node.Attributes["name"].Value;
                        node = node.ParentNode;
                        postDef.Mounting = node.Attributes["name"].Value;
                        node = node.ParentNode;
                        postDef.Installation = node.Attributes["name"].Value;
                        defs.Add(postDef);
                    }
                }

                return defs;
            }
            catch (Exception ex)
            {
                Console.WriteLine("PeltelinSignsXmlPosts - GetPostDefs: " + ex.Message);
                return null;
            }
        }

        /// <summary>
        /// Maps each state element whose set attribute is "true" (in any letter case) to its layer
        /// attribute, keyed by the element name.
        /// </summary>
        public Dictionary<string, string> GetPostLayers()
        {
            try
            {
                XmlNodeList nodeList = peltelinXmlDoc.PeltelinSignsXmlDoc.SelectSingleNode(Path_State_Symbology).ChildNodes;

                Dictionary<string, string> symbologies = new Dictionary<string, string>();
                foreach (XmlNode node in nodeList)
                {
                    // A child without a set attribute, or a child node that is not an element
                    // (such as a comment), has no attribute to read; the access throws and the
                    // method returns null.
                    bool set = (node.Attributes["set"].Value.ToLower() == "true") ? true : false;
                    if (!set)
                        continue;

                    // Add throws on a repeated element name, so two entries for the same state
                    // make the method return null.
                    symbologies.Add(node.Name, node.Attributes["layer"].Value);
                }

                return symbologies;
            }
            catch (Exception ex)
            {
                Console.WriteLine("PeltelinSignsXmlPosts - GetPostLayers: " + ex.Message);
                return null;
            }
        }

        /// <summary>
        /// This gets the states
        /// </summary>
        /// <returns></returns>
        public List<string> GetPostStates()
        {
             try
             {
                 
                 XmlNodeList nodeList = peltelinXmlDoc.PeltelinSignsXmlDoc.SelectSingleNode(Path_State_Symbology).ChildNodes;

                 Dictionary<int, string> States = new Dictionary<int, string>();
                 foreach (XmlNode node in nodeList)
                 {
                     bool set = (node.Attributes["set"].Value.ToLower() == "true") ? true : false;
                     if (!set)
                         continue;

                     // The key must be an integer, and states come back ordered by it: keys 3, 1,
                     // 2 on states C, A, B give A, B, C. A non-numeric or repeated key throws, and
                     // the method returns null.
                     int key = int.Parse(node.Attributes["key"].Value);                    
                     States.Add(key, node.Name);
                 }

                 List<string> statelist = new List<string>();
                 foreach (KeyValuePair<int, string> kvp in States.OrderBy(a => a.Key).ToList())
                     statelist.Add(kvp.Value);

                 return statelist;
             }
             catch (Exception ex)
             {
                 Console.WriteLine("PeltelinSignsXmlPosts - GetPostStates: " + ex.Message);
                 return null;
             }   
        }


        /// <summary>
        /// This gets the Layer for PostState
        /// </summary>
        /// <param name="state"></param>
        /// <returns></returns>
        public string GetPostLayer(string state)
        {
            try
            {            
                if (String.IsNullOrEmpty(state))
                    return String.Empty;

                // Matches the state name ignoring letter case. The method returns an empty string
                // when state is empty or unknown, but returns null when postSymbologies has not
                // been assigned, because the lookup then throws.
                if (!postSymbologies.Any(a => a.Key.ToLower() == state.ToLower()))
                    return String.Empty;

                return postSymbologies.First(a => a.Key.ToLower() == state.ToLower()).Value;                    
            }
            catch (Exception ex)
            {
                Console.WriteLine("PeltelinSignsXmlPosts - GetPostLayer: " + ex.Message);
                return null;
            }
        }

        /// <summary>
        /// Runs the query on every read and returns one entry per Post element under
        /// DefaultProperties.
        /// </summary>
        public List<PostDefaults> GetPostDefaults
        {
            get
            {
                // The list is created outside the try, so entries read before a failure are still
                // returned. With three Post elements and the second missing an attribute, the list
                // holds only the first.
                List<PostDefaults> defaults = new List<PostDefaults>();
                try
                {
                    XmlNodeList nodeList = peltelinXmlDoc.PeltelinSignsXmlDoc.SelectNodes("ApplicationSettings/DefaultProperties/Post");

                    foreach (XmlNode node in nodeList)
                    {
                        PostDefaults postdefault = new PostDefaults();
                        postdefault.installation = node.Attributes["installation"].Value;
                        postdefault.mounting = node.Attributes["mounting"].Value;
                        postdefault.state = node.Attributes["state"].Value;
                        postdefault.signtype = node.Attributes["signtype"].Value;
                        postdefault.option = node.Attributes["option"].Value;
                        postdefault.payitemname = node.Attributes["payitemname"].Value;
                        postdefault.payitemdesc = node.Attributes["payitemdesc"].Value;
                        defaults.Add(postdefault);
                    }
                }
                catch (Exception ex)
                {
                    Common.LogUtility.LogEx(ex);
                }

                return defaults;
            }
        }
        public string DefaultState
        {
            get
            {
                try
                {
                    // SelectSingleNode takes the first Post element, the same one that comes first
                    // in GetPostDefaults. Without one, node is null, the access throws, and the
                    // getter logs and returns an empty string. DefaultSignType and DefaultOption
                    // below follow the same pattern.
                    XmlNode node = peltelinXmlDoc.PeltelinSignsXmlDoc.SelectSingleNode("ApplicationSettings/DefaultProperties/Post");
                    string state = node.Attributes["state"].Value;
                    return state;
                }
                catch (Exception ex)
                {
                    Common.LogUtility.LogEx(ex);
                }
                return string.Empty;
            }
        }
        public string DefaultSignType
        {
            get
            {
                try
                {
                    XmlNode node = peltelinXmlDoc.PeltelinSignsXmlDoc.SelectSingleNode("ApplicationSettings/DefaultProperties/Post");
                    string signType = node.Attributes["signtype"].Value;
                    return signType;
                }
                catch (Exception ex)
                {
                    Common.LogUtility.LogEx(ex);
                }
                return string.Empty;
            }
        }
        public string DefaultOption
        {
            get
            {
                try
                {
                    XmlNode node = peltelinXmlDoc.PeltelinSignsXmlDoc.SelectSingleNode("ApplicationSettings/DefaultProperties/Post");
                    string option = node.Attributes["option"].Value;
                    return option;
                }
                catch (Exception ex)
                {
                    Common.LogUtility.LogEx(ex);
                }
                return string.Empty;
            }
        }

    }
    
}
