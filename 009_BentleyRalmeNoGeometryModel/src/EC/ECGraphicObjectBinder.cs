/*
 * Lazily builds the lightweight EC class "GraphicObject", derived from the graphic container
 * class, and records an earlier schema name for it through ECHelpers. Undo-style dirty checking
 * uses a snapshot of three values: the graphic handle, the group name and the select-all flag.
 * CopyContent and RestoreObjectFrom move those same three values between objects. Persistence
 * packs the same values into a GraphicObjectPersistenceBag and unpacks them onto an object. A
 * discarded object has its handle disposed when the handle is IDisposable.
 */
using System;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model.EC;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Lightweight;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    public class ECGraphicObjectBinder
        {
        #region Schema info
        private const string CLASS_GraphicObject = "GraphicObject";

        private static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
            {
            get 
                {
                if (null == m_class)
                    {
                    ModelLightweightClass cls = ModelLightweightClass.Create<GraphicObject>(CLASS_GraphicObject, ECClassBinder<ECGraphicContainerBinder>.Class, GraphicObject.Create);
                    // The three delegates capture state, copy state from another object, and
                    // release the handle when an object is discarded.
                    cls.SetDirtyCheckingDelegates(GetSnapShot, CopyContent, Dispose);
                    ECHelpers.SetPreviousClassName(cls, CLASS_GraphicObject, "Bentley_Civil__Model_Base.02.01");

                    // persistence
                    cls.SetPersistenceDelegates(SetPersistentProxy, GetProxyForPersistence);
                    m_class = cls;
                    }
                return m_class;
                }
            }

        /// <summary>
        /// The snapshot holds the values as they are at this call; later IsDifferent and
        /// RestoreObjectFrom compare against or write back these values.
        /// </summary>
        private static ObjectSnapShot GetSnapShot(object obj)
            {
            return new SnapShot((GraphicObject)obj);
            }

        /// <summary>
        /// Only references are copied, so source and target end up sharing the same handle object.
        /// </summary>
        private static void CopyContent(object targetObject, object sourceObject)
            {
            (targetObject as GraphicObject).GraphicHandle = (sourceObject as GraphicObject).GraphicHandle;
            (targetObject as GraphicObject).GroupName = (sourceObject as GraphicObject).GroupName;
            (targetObject as GraphicObject).SelectAllElements = (sourceObject as GraphicObject).SelectAllElements;
            }

        /// <summary>
        /// Handles that do not implement IDisposable, and null handles, are skipped.
        /// </summary>
        private static void Dispose(object obj)
            {
            IDisposable oldhandle = ((GraphicObject)obj).GraphicHandle as IDisposable;
            if (null != oldhandle)
                oldhandle.Dispose();
            }

        class SnapShot : ObjectSnapShot
            {
            private object m_graphicHandle;
            private string m_groupName;
            private bool m_selectAllElements;

            public SnapShot(GraphicObject obj)
                {
                m_graphicHandle = obj.GraphicHandle;
                m_groupName = obj.GroupName;
                m_selectAllElements = obj.SelectAllElements;
                }

            /// <summary>
            /// A change to any one of the three captured values makes the object count as
            /// different.
            /// </summary>
            public override bool IsDifferent(object obj)
                {
                GraphicObject o = obj as GraphicObject;

                // The handle is compared with the static Equals, so a null handle is handled; group names
                // compare by string value.
                return (!object.Equals(o.GraphicHandle, m_graphicHandle) ||
                        o.GroupName != m_groupName ||
                        o.SelectAllElements != m_selectAllElements);
                }

            /// <summary>
            /// Writes back all three captured values, undoing any change made since the snapshot
            /// was taken.
            /// </summary>
            public override void RestoreObjectFrom(object obj)
                {
                GraphicObject o = obj as GraphicObject;
                o.GraphicHandle = m_graphicHandle;
                o.GroupName = m_groupName;
                o.SelectAllElements = m_selectAllElements;
                }

            }
        #endregion

        #region persistence
        /// <summary>
        /// Carries the handle, group name and select-all flag between GetProxyForPersistence and
        /// SetPersistentProxy.
        /// </summary>
        public class GraphicObjectPersistenceBag : PersistenceBag
            {
            private object m_graphicHandle;
            private string m_groupName;
            private bool m_selectAllElement;

            /// <summary>
            /// Only the handle is set here, so a bag built this way has a null GroupName and a
            /// false SelectAllElements.
            /// </summary>
            public GraphicObjectPersistenceBag(double date, object graphicHandle)
                {
                m_graphicHandle = graphicHandle;
                }

            internal GraphicObjectPersistenceBag(GraphicObject ent)
                {
                m_graphicHandle = ent.GraphicHandle;
                m_groupName = ent.GroupName;
                m_selectAllElement = ent.SelectAllElements;
                }

            public object GraphicHandle
                {
                get { return m_graphicHandle; }
                }
            public string GroupName
                {
                get { return m_groupName; }
                }

            public bool SelectAllElements
                {
                get { return m_selectAllElement; }
                }
            }

        /// <summary>
        /// A null bag casts to null and leaves the object unchanged; a bag of any other type makes
        /// the cast throw.
        /// </summary>
        private static void SetPersistentProxy(object obj, PersistenceBag bag)
            {
            GraphicObject graphicObject = (GraphicObject)obj;
            GraphicObjectPersistenceBag graphicObjBag = (GraphicObjectPersistenceBag)bag;
            if (null != graphicObjBag)
                {
                graphicObject.GraphicHandle = graphicObjBag.GraphicHandle;
                graphicObject.GroupName = graphicObjBag.GroupName;
                graphicObject.SelectAllElements = graphicObjBag.SelectAllElements;
                }
            }
        /// <summary>
        /// The object must be a GraphicObject, or the constructor receives null and throws when it
        /// reads the handle.
        /// </summary>
        private static PersistenceBag GetProxyForPersistence(object obj)
            {
            return new GraphicObjectPersistenceBag(obj as GraphicObject);
            }
        #endregion
        }
    }
