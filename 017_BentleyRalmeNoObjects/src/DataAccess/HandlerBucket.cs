/*
 * Pairs a main entity handler with a list of sub-handlers that is created on first add, and picks
 * the handler for a given object. GetObjectHandler asks each sub-handler in the order it was added
 * and takes the first non-null answer, falling back to the main handler.
 */
using System.Collections.Generic;

namespace Bentley.RalmeNo.Objects.DataAccess
{
    internal class HandlerBucket
    {
        private readonly ModelEntityHandler m_handler;

        private List<ISubModelEntityHandler> m_subHandlers;

        public HandlerBucket(ModelEntityHandler handler)
        {
            m_handler = handler;
        }

        public void AddSubHandler(ISubModelEntityHandler handler)
        {
            if (null == m_subHandlers)
            {
                m_subHandlers = new List<ISubModelEntityHandler>();
            }

            // A sub-handler added twice is kept once, so it is consulted once.
            if (m_subHandlers.Contains(handler))
            {
                return;
            }

            m_subHandlers.Add(handler);
        }

        public ModelEntityHandler MainHandler => m_handler;

        public ModelEntityHandler GetObjectHandler(object obj)
        {
            ModelEntityHandler target = null;

            if (null != m_subHandlers)
            {
                foreach (var subHandler in m_subHandlers)
                {
                    var foundHandler = subHandler.GetSubHandlerForObject(obj);
                    if (null != foundHandler)
                    {
                        target = foundHandler;
                        break;
                    }
                }
            }

            // Covers both an empty or absent list and no sub-handler claiming the object.
            if (null == target)
            {
                target = m_handler;
            }

            return target;
        }
    }
}
