/*
 * Attaches a lightweight instance's data object to an IECInstance and routes drawing, cut drawing,
 * display info and description requests for that data to one process-wide graphics builder.
 * GraphicBuilderManager is a lazily created single instance that holds the builder most recently
 * passed to RegisterBuilder, and DynamicObjectHolder keeps the data and calls through it.
 * RegisterBuilder must run before any drawing, display-info or description call, since only
 * HasDisplayInfo checks for a missing builder.
 */
using Bentley.Collections;
using Bentley.RalmeNo.Graphics;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
namespace Bentley.RalmeNo.Objects.DataAccess
{
    internal class GraphicBuilderManager
    {
        private IGraphicBuilder m_builder;
        private static GraphicBuilderManager s_instance;
        public static GraphicBuilderManager GetInstance()
        {
            if (s_instance == null)
                s_instance = new GraphicBuilderManager();
            return s_instance;
        }
        public void RegisterBuilder(IGraphicBuilder builder)
        {
            // Replaces any previously registered builder, so the last registration wins.
            m_builder = builder;
        }
        public void DrawFromObject(object obj, IViewContext viewContext)
        {
            m_builder.DrawFromObject(obj, viewContext);
        }
        public bool DrawCutFromObject(object obj, ICutPlane plane, IViewContext viewContext)
        {
            return m_builder.DrawCutFromObject(obj, plane, viewContext);
        }
        public bool HasDisplayInfo(object obj)
        {
            // Reports no display info while no builder is registered, instead of calling through a
            // null builder.
            if (null == m_builder)
                return false;
            return m_builder.HasDisplayInfo(obj);
        }
        public bool GetDisplayInfoFromObject(object obj, IDisplayInfo displayInfo)
        {
            return m_builder.GetDisplayInfoFromObject(obj, displayInfo);
        }
        public string GetDescriptionFromObject(object obj, int desiredLength)
        {
            return m_builder.GetDescriptionFromObject(obj, desiredLength);
        }
    }
    public class DynamicObjectHolder
    {
        [KeyName("BCO.DynamicObjectHolder")]
        private class InnerAccessor : NamedValueAccessor<DynamicObjectHolder.InnerAccessor, DynamicObjectHolder> { }
        private object m_instanceData;
        public static DynamicObjectHolder Get(IECInstance instance)
        {
            DynamicObjectHolder wrapper = null;
            // The success flag of TryGetFrom is ignored; callers receive whatever value it leaves
            // in wrapper.
            InnerAccessor.TryGetFrom(instance, out wrapper);
            return wrapper;
        }
        public static void Set(IECInstance instance, LightweightInstance lwInstance)
        {
            // Any existing holder is removed first, so a second Set replaces the earlier data
            // rather than keeping it.
            if (InnerAccessor.IsContainedIn(instance))
                InnerAccessor.RemoveFrom(instance);
            // Only InstanceData is kept, read at the time of this call; the lightweight instance
            // itself is not held.
            InnerAccessor.SetIn(instance, new DynamicObjectHolder(lwInstance.InstanceData));
        }
        private DynamicObjectHolder(object instanceData)
        {
            m_instanceData = instanceData;
        }
        public void Draw(IViewContext viewContext)
        {
            GraphicBuilderManager.GetInstance().DrawFromObject(m_instanceData, viewContext);
        }
        public bool DrawCut(ICutPlane plane, IViewContext viewContext)
        {
            return GraphicBuilderManager.GetInstance().DrawCutFromObject(m_instanceData, plane, viewContext);
        }
        public bool HasDisplayInfo()
        {
            return GraphicBuilderManager.GetInstance().HasDisplayInfo(m_instanceData);
        }
        public bool GetDisplayInfo(IDisplayInfo displayInfo)
        {
            return GraphicBuilderManager.GetInstance().GetDisplayInfoFromObject(m_instanceData, displayInfo);
        }
        public string GetDescription(int desiredLength)
        {
            return GraphicBuilderManager.GetInstance().GetDescriptionFromObject(m_instanceData, desiredLength);
        }
    }
}
