/*
 * Builds the top level of a navigation tree. Its children come from an options string on the
 * owning navigator control, or, if that string names no classes, ids or selection, from a scan of
 * every model. GetChildren is a lazy iterator, so the parsing, the scan and any message box happen
 * only when a caller enumerates it. During a full scan, the integrity status of each object is
 * folded into one status per CLR type in the shared dictionary, and one ClassNode is yielded for
 * each type seen. The class, id and selection helpers yield nodes in that order; the id and
 * selection helpers build an object agenda and yield one ObjectNode per key.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Bentley.RalmeNo.CadSystem;
using Bentley.RalmeNo.Objects.Data;
using Bentley.DgnDisplayNET;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.Objects.Presentation.GenericTree
{
    /// <summary>
    /// Root of the tree: its name and display name are the fixed text "ROOT", its foreground colour
    /// is black and it always reports that it can have children.
    /// </summary>
    internal class RootNode : NavigationNode
    {
        #region Data

        /// <summary>
        /// Supplies the options string that selects how children are found; this field may be null,
        /// in which case GetChildren does a full model scan.
        /// </summary>
        private NavigatorControl m_parentControl;
        private string m_name = "ROOT";

        // Store the state of each ClassNode, the key is the class type
        private IDictionary<Type, ClassNodeIntegrityStatus> m_dict = new Dictionary<Type, ClassNodeIntegrityStatus>();

        #endregion

        #region Construction
        /// <summary>
        /// The root has no parent node, so null is passed to the base as the parent.
        /// </summary>
        public RootNode(NavigatorControl parentControl, IObjectSpace objectSpace)
            : base(null, objectSpace)
        {
            m_parentControl = parentControl;
        }
        #endregion

        #region Overrides

        /// <summary>
        /// <see cref="NavigationNode.CanHaveChildren"/>
        /// </summary>
        /// <returns>always true</returns>
        public override bool CanHaveChildren()
        {
            return true;
        }

        /// <summary>
        /// <see cref="NavigationNode.GetChildren"/>
        /// </summary>
        /// <returns>Returns the child nodes</returns>
        public override IEnumerable<NavigationNode> GetChildren()
        {
            // Stays null if reading the schemas throws; in that case the error box is shown and
            // the enumeration yields nothing.
            IECSchema[] schemas = null;

            IList<ClassNode> nodeList = new List<ClassNode>();

            try
            {
                schemas = ObjectSpace.Schemas;
            }
            catch
            {
                MessageBox.Show(StringLocalizer.Instance.GetLocalizedString("SchemaError"), StringLocalizer.Instance.GetLocalizedString("SchemaCaption"), MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            if (null != schemas)
            {
                // Space-separated keywords; for example "c Alignment:Corridor id 42 s" gives
                // classes Alignment and Corridor, id 42, and selection mode.
                string[] options = m_parentControl?.Options?.Split(' ');
                // Cleared on each enumeration, so the per-class statuses always describe the
                // latest scan; a class or id listing leaves it empty.
                m_dict.Clear();

                List<string> ids = null;
                List<string> classes = null;
                bool useSelection = false;
                
                if (options != null)
                {
                    for (int i = 0; i < options.Length; i++)
                    {
                        // The value that follows the keyword is consumed by i++. A trailing "id"
                        // with no value is ignored.
                        if ((options[i].Equals("ById", StringComparison.CurrentCultureIgnoreCase) || options[i].Equals("id", StringComparison.CurrentCultureIgnoreCase)) && i + 1 < options.Length)
                        {
                            i++;
                            if (ids == null) ids = new List<string>();
                            ids.Add(options[i]);
                        }
                        else if ((options[i].Equals("ByClass", StringComparison.CurrentCultureIgnoreCase) || options[i].Equals("c", StringComparison.CurrentCultureIgnoreCase)) && i + 1 < options.Length)
                        {
                            if (classes == null) classes = new List<string>();
                            i++;
                            // A class value may hold several names joined by colons; a repeated
                            // "c" keyword adds to the same list.
                            classes.AddRange(options[i].Split(':'));
                        }
                        else if (options[i].Equals("UseSelection", StringComparison.CurrentCultureIgnoreCase) || options[i].Equals("s", StringComparison.CurrentCultureIgnoreCase))
                        {
                            useSelection = true;
                        }
                    }

                    if (null != classes)
                    {
                        foreach (var node in GetChildrenUsingClasses(schemas, classes))
                        {
                            yield return node;
                        }
                    }

                    if (null != ids)
                    {
                        foreach (var node in GetChildrenUsingIds(ids))
                        {
                            yield return node;
                        }
                    }
                }

                // Selection mode is added after any class and id nodes, so one options string can
                // mix all three sources.
                if (useSelection)
                {
                    foreach (var node in GetChildrenUsingSelection())
                    {
                        yield return node;
                    }
                }

                // The full scan runs only when no option is found, which includes a null or empty
                // options string and one with only unknown words.
                if (null == classes && null == ids && false == useSelection)
                {
                    ICompletionBar completionBar = null;
                    ISessionManager sessionManager = ServiceManager.Instance.GetService<ISessionManager>();
                    if (null != sessionManager)
                    {
                        completionBar = sessionManager.ShowCompletionBar(StringLocalizer.Instance.GetLocalizedString("ScanningModel"));
                    }

                    ObjectTypeFilter filter = new ObjectTypeFilter();

                    // Scan all models for instances of the model
                    ModelScanningCriteria scanningCriteria = new ModelScanningCriteria();
                    scanningCriteria.SetScanAllModels();

                    if (null != m_parentControl && null != completionBar)
                    {
                        completionBar.Percent = 0;
                    }

                    // Turned off only for the scan and restored in the finally block, which in an
                    // iterator runs when the loop ends or the enumerator is disposed early.
                    ObjectHandlerManager.Instance.DisablePresentationProperties = true;
                    try
                    {
                        // Just using the filter to get an enumerator
                        ObjectSet scanningObjects = ObjectSpace.GetObjectSet(scanningCriteria, filter);
                        // If the count is zero the loop body never runs, so the percentage never
                        // divides by zero.
                        var numObjects = scanningObjects.Count;
                        int objectNum = 0;
                        foreach (Object instance in scanningObjects)
                        {
                            if (null != completionBar)
                            {
                                // Integer percent computed before the counter advances: with 200
                                // objects, the 51st object (objectNum 50) sets 25.
                                completionBar.Percent = (100 * objectNum / numObjects);
                            }
                            objectNum++;
                            Type elementCLRType = instance.GetType();
                            // The report status drives the per-type status below.
                            var report = ObjectSpace.CheckIntegrity(instance, true);
                            // A type already seen is updated in place; a new type gets its first
                            // status and, if it maps to an EC class, a ClassNode.
                            if (m_dict.ContainsKey(elementCLRType))
                            {
                                // A problem status only raises the stored value when the stored
                                // value compares lower than the matching "at least one" value, so
                                // the stored value never falls back.
                                if (ModelIntegrityStatus.Corrupt == report.Status)
                                {
                                    if (m_dict[elementCLRType] < ClassNodeIntegrityStatus.AtLeastOneIsCorrupted)
                                    {
                                        m_dict[elementCLRType] = ClassNodeIntegrityStatus.AtLeastOneIsCorrupted;
                                    }
                                }
                                else if (ModelIntegrityStatus.Obsolete == report.Status)
                                {
                                    if (m_dict[elementCLRType] < ClassNodeIntegrityStatus.AtLeastOneIsObsolete)
                                    {
                                        m_dict[elementCLRType] = ClassNodeIntegrityStatus.AtLeastOneIsObsolete;
                                    }
                                }
                                else if (ModelIntegrityStatus.Warning == report.Status)
                                {
                                    if (m_dict[elementCLRType] < ClassNodeIntegrityStatus.AtLeastOneHasWarning)
                                    {
                                        m_dict[elementCLRType] = ClassNodeIntegrityStatus.AtLeastOneHasWarning;
                                    }
                                }
                                else
                                {
                                    // A status that is not corrupt, obsolete or warning turns an
                                    // "all are" value into the matching "at least one" value. For
                                    // example, an obsolete object followed by a sound one gives
                                    // AllAreObsolete, then AtLeastOneIsObsolete.
                                    if (m_dict[elementCLRType] == ClassNodeIntegrityStatus.AllAreObsolete)
                                    {
                                        m_dict[elementCLRType] = ClassNodeIntegrityStatus.AtLeastOneIsObsolete;
                                    }
                                    else if (m_dict[elementCLRType] == ClassNodeIntegrityStatus.AllAreCorrupted)
                                    {
                                        m_dict[elementCLRType] = ClassNodeIntegrityStatus.AtLeastOneIsCorrupted;
                                    }
                                    else if (m_dict[elementCLRType] == ClassNodeIntegrityStatus.AllHaveWarning)
                                    {
                                        m_dict[elementCLRType] = ClassNodeIntegrityStatus.AtLeastOneHasWarning;
                                    }
                                }
                            }
                            else
                            {
                                // The first object of a type sets an "all are" value, or Success,
                                // which later objects refine.
                                if (ModelIntegrityStatus.Obsolete == report.Status)
                                {
                                    m_dict.Add(elementCLRType, ClassNodeIntegrityStatus.AllAreObsolete);
                                }
                                else if (ModelIntegrityStatus.Corrupt == report.Status)
                                {
                                    m_dict.Add(elementCLRType, ClassNodeIntegrityStatus.AllAreCorrupted);
                                }
                                else if (ModelIntegrityStatus.Warning == report.Status)
                                {
                                    m_dict.Add(elementCLRType, ClassNodeIntegrityStatus.AllHaveWarning);
                                }
                                else
                                {
                                    m_dict.Add(elementCLRType, ClassNodeIntegrityStatus.Success);
                                }

                                // Types with no EC class are still counted in the dictionary but
                                // get no child node.
                                IECClass eclass = ObjectSpace.GetECClass(elementCLRType);
                                if (null != eclass)
                                {
                                    var childnode = new ClassNode(ObjectSpace, eclass, this);

                                    nodeList.Add(childnode);
                                    yield return childnode;
                                }
                            }
                        }
                    }
                    finally
                    {
                        ObjectHandlerManager.Instance.DisablePresentationProperties = false;
                    }

                    if (null != completionBar)
                    {
                        completionBar.Close();
                    }
                }
            }
        }

        /// <summary>
        /// Looks up each requested name in every schema, so a name found in two schemas yields two
        /// nodes; unknown names are skipped.
        /// </summary>
        private IEnumerable<NavigationNode> GetChildrenUsingClasses(IECSchema[] schemas, List<string> classes)
        {
            foreach (var schema in schemas)
            {
                foreach (string cls in classes)
                {
                    IECClass ecClass = schema.GetClass(cls);
                    if (null != ecClass)
                    {
                        // The schema class is mapped to its CLR type and back, so the node is
                        // built from the EC class the object space holds for that type.
                        ModelLightweightClass lwClass = ecClass as ModelLightweightClass;
                        ecClass = ObjectSpace.GetECClass(lwClass.CLRType);
                        if (null != ecClass)
                        {
                            ClassNode node = new ClassNode(ObjectSpace, ecClass, this);
                            yield return node;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Builds an agenda from the current selection; the callback marks every offered key as
        /// included, and one ObjectNode is yielded per key.
        /// </summary>
        private IEnumerable<NavigationNode> GetChildrenUsingSelection()
        {
            var factory = ServiceManager.Instance.GetService<IObjectAgendaFactory>();

            var agenda = factory?.GetNewObjectAgenda();
            if (null != agenda)
            {
                agenda.AddFromSelection(new ObjectSelectionCriteria(true),
                    delegate (ObjectKey objectKey, object userArgs)
                    {
                        ObjectAgendaAction action = new ObjectAgendaAction();
                        action.ActionType = ObjectAgendaActionType.Include;
                        return action;
                    }, null);
                foreach (var objectKey in agenda)
                {
                    NavigationNode child = new ObjectNode(ObjectSpace, objectKey, this);
                    yield return child;
                }
            }
        }

        /// <summary>
        /// Numeric ids are looked up as element ids in the model that holds the root file object;
        /// other ids are turned into object keys by InstanceIdHelper. For example, "1234" is found
        /// as an element, while "abc" goes through the helper.
        /// </summary>
        private IEnumerable<NavigationNode> GetChildrenUsingIds(List<string> ids)
        {
            var factory = ServiceManager.Instance.GetService<IObjectAgendaFactory>();

            var agenda = factory?.GetNewObjectAgenda();
            if (null != agenda)
            {
                // Returns null when no schema holds a class named "RootFile".
                var rootFileClass = GetRootFileClass();

                var objectFilter = new ObjectTypeFilter();
                objectFilter.AddType(ObjectSpace.GetCLRType(rootFileClass));

                var dummy = new ModelScanningCriteria();
                dummy.SetScanAllModels();

                // Takes the first root file object found across all models, or null if none
                // exists.
                object rootFile = ObjectSpace.GetObjectSet(dummy, objectFilter).FirstOrDefault();

                DgnModel rootFileModel = null;
                if (null != rootFile)
                {
                    var rootFileObjectKey = ObjectSpace.GetObjectKey(rootFile);
                    agenda.Insert(rootFileObjectKey);
                    // The root file key is put in the agenda only to read the model of its display
                    // path; the agenda is then cleared so that only the requested ids are listed.
                    rootFileModel = agenda.GetDisplayPath(0).CursorElement.DgnModel;
                    agenda.Clear();
                }

                var connectionModel = ObjectSpace.Connection.Model;

                // Without a root file model, no ids are added and the agenda stays empty, so
                // nothing is yielded.
                if (null != rootFileModel)
                {
                    foreach (var id in ids)
                    {
                        if (null != rootFileModel)
                        {
                            ulong eid;
                            // An id that fails to parse as an unsigned 64-bit number takes the
                            // instance-id path instead.
                            if (ulong.TryParse(id, out eid))
                            {
                                var element = rootFileModel.FindElementById(new ElementId(ref eid));
                                if (null != element)
                                {
                                    agenda.Insert(element);
                                }
                            }
                            else
                            {
                                ObjectKey objKey = InstanceIdHelper.GetObjectKey(id);
                                agenda.Insert(objKey);
                            }
                        }
                    }
                }

                // Yields one ObjectNode per key in the agenda; keys are yielded in the agenda's
                // enumeration order.
                foreach (var objectKey in agenda)
                {
                    NavigationNode child = new ObjectNode(ObjectSpace, objectKey, this);
                    yield return child;
                }
            }
        }

        /// <summary>
        /// <see cref="NavigationNode.GetName"/>
        /// </summary>
        /// <returns>name of this node.</returns>
        public override string GetName()
        {
            return m_name;
        }

        /// <summary>
        /// <see cref="NavigationNode.GetDisplayName"/>
        /// </summary>
        /// <returns>name of this node</returns>
        public override string GetDisplayName()
        {
            return m_name;
        }

        /// <summary>
        /// <see cref="NavigationNode.GetForegroundColor"/>
        /// </summary>
        /// <returns>ForegroundColor of this node</returns>
        public override Color GetForegroundColor()
        {
            return Color.Black;
        }
        #endregion

        #region View Logic
        public NavigatorControl ParentControl { get { return m_parentControl; } }
        /// <summary>
        /// Per-type integrity statuses filled by the full scan in GetChildren; it is empty before
        /// the first enumeration and after a class or id listing.
        /// </summary>
        public IDictionary<Type, ClassNodeIntegrityStatus> Dict { get { return m_dict; } }

        /// <summary>
        /// Pairs each schema with its "RootFile" lookup and keeps the first non-null class, in
        /// schema order.
        /// </summary>
        private IECClass GetRootFileClass()
        {
            return ObjectSpace.Schemas.Select(schema => new { schema, ecclass = schema.GetClass("RootFile") })
                            .Where(d => d.ecclass != null).Select(d => d.ecclass).FirstOrDefault();
        }
        #endregion
    }
}
