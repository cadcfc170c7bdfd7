/*
 * Attaches one context menu provider to a class, and subclasses inherit it. The provider is fixed
 * at construction and exposed read-only through MenuProvider.
 */
using Bentley.ECObjects.UI;
using System;

namespace Bentley.RalmeNo.Formatting
    {
    [AttributeUsage (AttributeTargets.Class, Inherited = true, AllowMultiple = false)]
    public sealed class FormatMenuProviderAttribute : Attribute
        {
        private IECContextMenuProvider m_menuProvider;

        public FormatMenuProviderAttribute(IECContextMenuProvider menuProvider)
            {
            this.m_menuProvider = menuProvider;
            }

        public IECContextMenuProvider MenuProvider
            {
            get { return m_menuProvider; }
            }
        }
    }
