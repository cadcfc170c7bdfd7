using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.ContentManagementModel
{
    /// <summary>
    /// Provides a kind of settings to an applications object providing knowledge about [object] specific attributes and allows to set an provider for this instances.
    /// </summary>
    public abstract class ApplicationObjectSettings : Entity, IAnnotationHost
    {
        #region Constructors

        /// <summary>
        /// Construtor for <see cref="ApplicationObjectSettings"/>
        /// </summary>
        protected ApplicationObjectSettings() : base()
        {
            // The new-style list must exist before the accessor is created, because the delegate
            // returns it for each list access.
            m_geometryAspectListNew = new ArrayListWithProperties();
            // The delegate reads the field lazily, so assigning GeometryAspectListNew later
            // retargets the accessor without rebuilding it.
            m_geometryAspects = GeometryAspectReferenceAccessor.Create(this, delegate { return m_geometryAspectListNew; });
        }

        #endregion Constructors

        #region Provider information

        private ApplicationObjectSettingsProvider m_provider;
        private string m_providerName = string.Empty;

        /// <summary>
        /// Action that performs presentation specific synchronization while a sync is in progress.
        /// </summary>
        protected Action<INamedEntity> m_presentationSync;

        /// <summary>
        /// Gets or sets the application assembly name which should be used to retrieve implementations of <see cref="ApplicationObjectSettings"/>.
        /// </summary>
        public string ProviderName
        {
            [System.Diagnostics.DebuggerStepThrough]
            get { return m_providerName; }
            [System.Diagnostics.DebuggerStepThrough]
            set { m_providerName = value; }
        }

        /// <summary>
        /// Gets a value indicating whether a provider for this instance could be loaded.
        /// </summary>
        public bool IsProviderLoaded
        {
            get
            {
                if (Provider != null)
                    return true;
                return false;
            }
        }

        /// <summary>
        /// Gets the <see cref="ApplicationObjectSettingsProvider"/> registered for the type of this instance.
        /// </summary>
        public ApplicationObjectSettingsProvider Provider
        {
            get
            {
                // The provider is resolved lazily by the runtime type and cached. A null result is
                // not cached, so the lookup is repeated on each access until a provider is found.
                if (m_provider == null)
                    m_provider = ContentManagementProviders.Instance.GetApplicationObjectSettingsProvider(GetType());
                return m_provider;
            }
        }

        #endregion Provider information

        #region Geometry aspects

        /// <summary>
        /// Collection-like object for <see cref="GeometryAspectReference"/>s.
        /// </summary>
        internal class GeometryAspectReferenceAccessor : IEnumerable<GeometryAspectReference>
        {
            private QualifiedReferenceList m_list;
            private ApplicationObjectSettings m_parent;
            protected GeometryAspectReferenceAccessor(ApplicationObjectSettings parent, QualifiedReferenceList.GetInnerListDelegate del)
            {
                m_parent = parent;
                m_list = new QualifiedReferenceList(del);
            }

            /// <summary>
            /// Rebinds the holder's ReferencedObject from the qualified reference on every read, so
            /// callers always see the object the list currently resolves to. A holder that is not a
            /// GeometryAspectReference would cause a NullReferenceException on the assignment.
            /// </summary>
            private GeometryAspectReference GetPersisted(QualifiedReference r)
            {
                GeometryAspectReference gar = r.Holder as GeometryAspectReference;
                gar.ReferencedObject = r.ReferencedObject as GeometryAspect;
                return gar;
            }

            private void Insert(Int32 index, GeometryAspectReference interest)
            {
                QualifiedReference qr = new QualifiedReference(interest.ReferencedObject, interest);
                m_list.Insert(index, qr);
            }

            private void Add(GeometryAspectReference interest)
            {
                QualifiedReference qr = new QualifiedReference(interest.ReferencedObject, interest);
                m_list.Add(qr);
            }

            internal void RemoveAt(Int32 i)
            {
                m_list.RemoveAt(i);
            }

            internal void Clear()
            {
                m_list.Clear();
            }

            private GeometryAspectReference AddNew(String tag, GeometryAspect referencedEntity)
            {
                GeometryAspectReference gr = new GeometryAspectReference();
                gr.Tag = tag;
                gr.ReferencedObject = referencedEntity;
                Add(gr);
                return gr;
            }

            public Int32 Count { get { return m_list.Count; } }

            public Int32 IndexOf(GeometryAspectReference o)
            {
                // Lookup builds a fresh QualifiedReference, so a match depends on
                // QualifiedReferenceList.IndexOf comparing by referenced object and holder rather
                // than by instance.
                QualifiedReference qr = new QualifiedReference(o.ReferencedObject, o);
                return m_list.IndexOf(qr);
            }

            public GeometryAspectReference this[Int32 i]
            {
                get { return GetPersisted(m_list.GetAt(i)); }
            }

            private IEnumerable<GeometryAspectReference> Members
            {
                get { foreach (QualifiedReference qr in m_list.GetMembers()) yield return GetPersisted(qr); }
            }

            /// <summary>
            /// Gets the first <see cref="GeometryAspect"/> in the collection with the specified <paramref name="name"/> as it <see cref="GeometryAspectReference.Tag"/>.
            /// </summary>
            /// <param name="name"></param>
            /// <returns></returns>
            [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1716:IdentifiersShouldNotMatchKeywords", MessageId = "name")]
            public GeometryAspect GetFromName(String name)
            {
                // Returns the first reference whose tag matches exactly, comparing
                // case-sensitively. A null name matches only references with a null tag.
                foreach (GeometryAspectReference ga in this)
                    if (ga.Tag == name)
                        return ga.ReferencedObject;
                return null;
            }

            /// <summary>
            /// Removes all <see cref="GeometryAspect"/>s with the specified <paramref name="name"/> as it <see cref="GeometryAspectReference.Tag"/> from the collection.
            /// </summary>
            /// <param name="name"></param>
            /// <returns></returns>
            [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1716:IdentifiersShouldNotMatchKeywords", MessageId = "name")]
            public Boolean RemoveFromName(String name)
            {
                // Scans from the end and stops after the first match, so only the last reference
                // with this tag is removed despite the summary wording. Callers that need all
                // duplicates gone must call again until it returns false.
                for (Int32 i = Count - 1; i >= 0; i--)
                {
                    if (this[i].Tag == name)
                    {
                        RemoveAt(i);
                        return true;
                    }
                }
                return false;
            }

            [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1716:IdentifiersShouldNotMatchKeywords", MessageId = "name")]
            internal Boolean PurgeSimilarAndKeepName(String name)
            {
                // Removes one case-variant of name per call, never the exact match; the caller
                // loops until false. For tags "Road", "ROAD", "road" and name "Road", two calls
                // remove "road" and then "ROAD", and a third call returns false.
                for (int index = Count - 1; index >= 0; index--)
                {
                    var item = this[index];
                    // Case folding uses the current culture through ToLower, so whether two tags
                    // count as similar can depend on the culture. A null Tag would throw here.
                    if (item.Tag.ToLower().Equals(name.ToLower()))
                    {
                        if (item.Tag != name)
                        {
                            this.RemoveAt(index);
                            return true;
                        }
                    }
                }
                return false;
            }


            /// <summary>
            /// Checks whether an <see cref="GeometryAspect"/> with the specified <paramref name="name"/> as it <see cref="GeometryAspectReference.Tag"/> exists in the collection.
            /// </summary>
            /// <param name="name"></param>
            /// <returns></returns>
            [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1716:IdentifiersShouldNotMatchKeywords", MessageId = "name")]
            public Boolean ExistName(String name)
            {
                return GetFromName(name) != null;
            }

            /// <summary>
            /// Adds an <see cref="GeometryAspect"/> to the collection using with the specified <paramref name="tag"/>.
            /// </summary>
            /// <param name="ga"></param>
            /// <param name="tag"></param>
            public void Add(GeometryAspect ga, String tag)
            {
                this.AddNew(tag, ga);
            }

            #region IEnumerable<GA> Members

            /// <see cref="IEnumerable<GA>.GetEnumerator"/>
            public new IEnumerator<GeometryAspectReference> GetEnumerator()
            {
                return Members.GetEnumerator();
            }

            #endregion IEnumerable<CD> Members

            #region IEnumerable Members

            /// <see cref="IEnumerable.GetEnumerator"/>
            [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1033:InterfaceMethodsShouldBeCallableByChildTypes")]
            [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "2", Justification = "False positive since the parameter is used and validated in this[i]")]
            IEnumerator IEnumerable.GetEnumerator()
            {
                return Members.GetEnumerator();
            }

            #endregion IEnumerable Members

            public static GeometryAspectReferenceAccessor Create(ApplicationObjectSettings parent, QualifiedReferenceList.GetInnerListDelegate del)
            {
                return new GeometryAspectReferenceAccessor(parent, del);
            }
        }

        /// <summary>
        /// Collection-like object for <see cref="GeometryAspect"/>s.
        /// </summary>
        protected class GeometryAspectReferences : IEnumerable<GeometryAspect>
        {
            private GeometryAspectReferenceAccessor m_accessor;
            private INamedList m_list;

            internal GeometryAspectReferences(GeometryAspectReferenceAccessor accessor, INamedList list)
            {
                m_accessor = accessor;
                m_list = list;
                // Migration step: the legacy named list is copied into the accessor only while the
                // accessor is empty, so entries are never imported twice. The name recorded for
                // each object becomes its tag.
                if (m_accessor.Count == 0)
                {
                    for (Int32 i = 0; i < m_list.Count; i++)
                    {
                        GeometryAspect ga = m_list[i] as GeometryAspect;
                        String name = m_list.GetNameFromObject(ga);
                        m_accessor.Add(ga, name);
                    }
                }
            }
            /// <summary>
            /// Gets the first <see cref="GeometryAspect"/> in the collection with the specified <paramref name="name"/> as it tag property, see <see cref="GeometryAspect.GetTag"/>.
            /// </summary>
            /// <param name="name"></param>
            /// <returns></returns>
            [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1716:IdentifiersShouldNotMatchKeywords", MessageId = "name")]
            public GeometryAspect GetFromName(String name)
            {
                return m_accessor.GetFromName(name);
            }

            /// <summary>
            /// Removes all <see cref="GeometryAspect"/>s with the specified <paramref name="name"/> as it tag property, see <see cref="GeometryAspect.GetTag"/> from the collection.
            /// </summary>
            /// <param name="name"></param>
            /// <returns></returns>
            [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1716:IdentifiersShouldNotMatchKeywords", MessageId = "name")]
            public Boolean RemoveFromName(String name)
            {
                // The legacy name-keyed list is emptied on every mutation so a later wrapper's
                // constructor cannot re-import it over the edited references; once the accessor
                // holds entries, it alone is the source of truth.
                m_list.Clear();
                return m_accessor.RemoveFromName(name);
            }

            public Boolean PurgeSimilarAndKeepName(String name)
            {
                // Same rule as RemoveFromName: the legacy list is cleared before any change so the
                // accessor stays the only store.
                m_list.Clear();
                return m_accessor.PurgeSimilarAndKeepName(name);
            }

            /// <summary>
            /// Checks whether an <see cref="GeometryAspect"/> with the specified <paramref name="name"/> as it tag property, see <see cref="GeometryAspect.GetTag"/> exists in the collection.
            /// </summary>
            /// <param name="name"></param>
            /// <returns></returns>
            [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1716:IdentifiersShouldNotMatchKeywords", MessageId = "name")]
            public Boolean ExistName(String name)
            {
                return m_accessor.ExistName(name);
            }

            /// <summary>
            /// Adds an <see cref="GeometryAspect"/> to the collection using with the specified <paramref name="tag"/>.
            /// </summary>
            /// <param name="ga"></param>
            /// <param name="tag"></param>
            public void Add(GeometryAspect ga, String tag)
            {
                // Clearing the legacy list first keeps it from being migrated again on the next
                // GeometryAspects access, which would duplicate entries next to the one being
                // added.
                m_list.Clear();
                m_accessor.Add(ga, tag);
            }

            public IEnumerable<GeometryAspectReference> GetReferences()
            {
                return m_accessor;
            }

            #region IEnumerable<CD> Members

            /// <see cref="IEnumerable<CD>.GetEnumerator"/>
            [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1033:InterfaceMethodsShouldBeCallableByChildTypes")]
            [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "2", Justification = "False positive since the parameter is used and validated in this[i]")]
            IEnumerator<GeometryAspect> IEnumerable<GeometryAspect>.GetEnumerator()
            {
                return new GAEnumerator(m_accessor);
            }

            #endregion IEnumerable<CD> Members

            #region IEnumerable Members

            /// <see cref="IEnumerable.GetEnumerator"/>
            [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1033:InterfaceMethodsShouldBeCallableByChildTypes")]
            [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "2", Justification = "False positive since the parameter is used and validated in this[i]")]
            IEnumerator IEnumerable.GetEnumerator()
            {
                return new GAEnumerator(m_accessor);
            }

            #endregion IEnumerable Members

            private class GAEnumerator : IEnumerator<GeometryAspect>
            {
                private IEnumerator<GeometryAspectReference> m_enum;

                public GAEnumerator(GeometryAspectReferenceAccessor accessor)
                {
                    m_enum = accessor.GetEnumerator();
                }

                object IEnumerator.Current
                {
                    get { return m_enum.Current.ReferencedObject; }
                }

                GeometryAspect IEnumerator<GeometryAspect>.Current
                {
                    get { return m_enum.Current.ReferencedObject; }
                }

                void IDisposable.Dispose()
                {
                    m_enum.Dispose();
                }

                bool IEnumerator.MoveNext()
                {
                    return m_enum.MoveNext();
                }

                void IEnumerator.Reset()
                {
                    m_enum.Reset();
                }
            }
        }

        /// <summary>
        /// Marked DoNotCopy because the accessor wraps this instance's own list, so a copy must
        /// build its own accessor.
        /// </summary>
        [DoNotCopy]
        private GeometryAspectReferenceAccessor m_geometryAspects;

        /// <summary>
        /// Gets the <see cref="GeometryAspect"/>s collection to this <see cref="ApplicationObjectSettings"/> instance.
        /// Obtain <see cref="GeometryAspect"/>s by either using the indexer operator=&gt; <c>[i]</c&gt;&gt; or the foreach statement.
        /// </summary>
        protected GeometryAspectReferences GeometryAspects { get { return new GeometryAspectReferences(this.m_geometryAspects, this.m_geometryAspectList); } }

        private INamedList m_geometryAspectList = new ArrayNamedList();

        internal INamedList GeometryAspectList
        {
            get { return m_geometryAspectList; }
            set { m_geometryAspectList = value; }
        }

        private IListWithProperties m_geometryAspectListNew;


        internal IListWithProperties GeometryAspectListNew
        {
            get { return m_geometryAspectListNew; }
            set { m_geometryAspectListNew = value; }
        }

        #endregion Geometry aspects

        #region Geometry aspect object space operations

        /// <summary>
        /// Returns a boolean value indicating if a linear geometry aspect exists.
        /// </summary>
        /// <param name="tag">The tag specifying the linear geometry aspect to check the existance of.</param>
        /// <returns>True if a line style of given name is part of this object space, false otherwise.</returns>
        public Boolean HasLinearGeometryAspectTag(String tag)
        {
            return this.GetGeometryAspectByTag(tag) != null;
        }

        /// <summary>
        /// Gets a <see cref="GeometryAspect"/> of given tag.
        /// </summary>
        /// <param name="tag">The tag name of the <see cref="GeometryAspect"/> desired.</param>
        /// <returns>The <see cref="GeometryAspect"/> or null if non exists with the specified name.</returns>
        protected GeometryAspect GetGeometryAspectByTag(String tag)
        {
            return this.GeometryAspects.GetFromName(tag);
        }

        /// <summary>
        /// Sets a <see cref="GeometryAspect"/> as a main <see cref="GeometryAspect"/> of the specified named.
        /// </summary>
        /// <param name="tag">The tag name of the <see cref="GeometryAspect"/> to set.</param>
        /// <param name="geometryAspect">The <see cref="GeometryAspect"/> to set as the main <see cref="GeometryAspect"/> for the specified tag name.</param>
        /// <returns>True, if the <see cref="GeometryAspect"/> could be set, false otherwise.</returns>
        protected Boolean SetGeometryAspectByTag(String tag, GeometryAspect geometryAspect)
        {
            // Null or empty tags and null aspects are rejected and return false without altering
            // existing references.
            if (!String.IsNullOrEmpty(tag) && geometryAspect != null)
            {
                // Any existing reference for the tag is dropped first, so that each call leaves at
                // most this one new entry for the tag. RemoveFromName removes only one match, so
                // tags that were already duplicated can keep older entries.
                if (this.GeometryAspects.ExistName(tag))
                    this.GeometryAspects.RemoveFromName(tag);

                // A NullGeometryAspect acts as a clear: the old entry for the tag is removed and
                // nothing is added, and the method returns false even though the tag was changed.
                if (!(geometryAspect is NullGeometryAspect))
                {
                    this.GeometryAspects.Add(geometryAspect, tag);
                    return true;
                }
            }
            return false;
        }

        #endregion Geometry aspect object space operations

        #region Object space operations

        /// <summary>
        /// Copies this instance to the target <see cref="IObjectTracker"/>.
        /// The changeset history of the source and target object space are ignored.
        /// </summary>
        /// <param name="targetObjectSpace"></param>
        /// <param name="targetModel"></param>
        /// <param name="libraryObjectSpace"></param>
        /// <param name="sourceObjectSetting"></param>
        protected virtual void OnCopyFrom(IObjectTracker targetObjectSpace, ContentManagementModel targetModel, IObjectTracker libraryObjectSpace, ApplicationObjectSettings sourceObjectSetting) { }

        /// <summary>
        /// Copies this instance to the target <see cref="IObjectTracker"/>.
        /// The changeset history of the source and target object space are ignored.
        /// </summary>
        /// <param name="targetObjectSpace"></param>
        /// <param name="targetModel"></param>
        /// <param name="libraryObjectSpace"></param>
        /// <param name="applicationObjectSetting"></param>
        public void CopyFrom(IObjectTracker targetObjectSpace, ContentManagementModel targetModel, IObjectTracker libraryObjectSpace, ApplicationObjectSettings applicationObjectSetting)
        {
            // Base aspects are copied before the derived hook, so an override of OnCopyFrom can
            // rely on the geometry aspects already being present.
            this.CopyFromLocal(targetObjectSpace, targetModel, libraryObjectSpace, applicationObjectSetting);
            this.OnCopyFrom(targetObjectSpace, targetModel, libraryObjectSpace, applicationObjectSetting);
        }

        #endregion Object space operations

        #region Internal methods

        /// <summary>
        /// Sets the first geometry aspect matching the type of the given entity on that entity. Advised to overide for custom application.
        /// </summary>
        /// <param name="entity">Entity to set the aspect for</param>        
        public virtual void SetAspectForEntity(FeaturizedEntity entity)
        {
            foreach (GeometryAspect ga in this.GeometryAspects)
            {
                // Only the first aspect, in reference order, whose type matches the entity's class
                // is applied. When none matches, the entity keeps its current aspect.
                if (ga.DoesTypeMatchDomainClass(entity.GetType()))
                {
                    entity.SetGeometryAspect(ga);
                    return;
                }
            }
        }

        /// <summary>
        /// Synchronizes the presentation model with data from the specified target <see cref="IObjectTracker" />.
        /// Additionally a presentation synchronization action is supplied which performs presentation specific sync methods after the model <see cref="IObjectTracker" /> is synced.
        /// </summary>
        /// <param name="targetObjectSpace"></param>
        /// <param name="targetModel"></param>
        /// <param name="libraryObjectSpace"></param>
        /// <param name="applicationObjectSetting"></param>
        /// <param name="presentationSync"></param>
        public void SyncFrom(IObjectTracker targetObjectSpace, ContentManagementModel targetModel,
                             IObjectTracker libraryObjectSpace, ApplicationObjectSettings applicationObjectSetting,
                             Action<INamedEntity> presentationSync)
        {
            // The callback is stored in a field because CopyFromLocal reads it indirectly. The
            // finally block resets it even if the copy throws, so a later CopyFrom does not reuse
            // a stale callback. This is not reentrant: a nested SyncFrom on the same instance
            // clears the outer callback.
            this.m_presentationSync = presentationSync;
            try
            {
                this.CopyFrom(targetObjectSpace, targetModel, libraryObjectSpace, applicationObjectSetting);
            }
            finally
            {
                this.m_presentationSync = null;
            }
        }

        /// <summary>
        /// Removes geometry aspect references whose tag differs from the specified tag only by case,
        /// provided a reference with exactly that tag exists.
        /// </summary>
        /// <param name="keepOnlyTag"></param>
        protected void PurgeSimilarAndKeepName(string keepOnlyTag)
        {
            var sameTagReferences = new List<GeometryAspectReference>();
            var isValid = false;
            foreach (var item in this.GeometryAspects.GetReferences())
            {
                // The tag comparison ignores case here; the exact check below decides whether the
                // tag to keep is actually present.
                if (!string.IsNullOrEmpty(keepOnlyTag) && keepOnlyTag.ToLower().Equals(item.Tag.ToLower()))
                {
                    if (keepOnlyTag.Equals(item.Tag))
                    {
                        isValid = true;
                    }
                    sameTagReferences.Add(item);
                }

            }
            // Purging only runs when at least one case-variant exists besides an exact match;
            // without the exact tag nothing is removed, so a value is never lost by removing every
            // spelling. The non-short-circuit & evaluates both sides, which is harmless here
            // because both are plain locals.
            if (sameTagReferences.Count > 1 & isValid)
            {
                // Each call removes a single variant, so the loop repeats until no variant is
                // left.
                while (this.GeometryAspects.PurgeSimilarAndKeepName(keepOnlyTag))
                {
                }
            }
        }

        private void CopyFromLocal(IObjectTracker targetObjectSpace, ContentManagementModel targetModel,
                                   IObjectTracker libraryObjectSpace, ApplicationObjectSettings applicationObjectSetting)
        {
            // Walks the source's references in order; for a repeated tag the last one copied wins,
            // because SetGeometryAspectByTag replaces the earlier entry.
            foreach (GeometryAspectReference aspectReference in applicationObjectSetting.GeometryAspects.GetReferences())
            {
                // Without a target model nothing is copied at all, and the presentation sync
                // callback is never invoked.
                if (targetModel != null)
                {
                    //add geometry aspect to model
                    string tag = aspectReference.Tag;
                    GeometryAspect aspect = ContentManagementModel.AddGeometryAspectFromLibrary(targetObjectSpace,
                                                                            targetModel,
                                                                            aspectReference.ReferencedObject);
                    // Aspects without a tag are added to the model by AddGeometryAspectFromLibrary
                    // but are not referenced by this settings object.
                    if (!string.IsNullOrEmpty(tag) && aspect != null)
                    {
                        this.SetGeometryAspectByTag(tag, aspect);
                    }

                    // The callback is set only while SyncFrom is running, so plain CopyFrom skips
                    // the presentation sync. If AddGeometryAspectFromLibrary returned null, the
                    // presentation sync is skipped for that reference.
                    if (this.m_presentationSync != null && aspect != null)
                    {
                        aspect.SyncFrom(targetObjectSpace, targetModel,
                                        libraryObjectSpace, aspectReference.ReferencedObject, this.m_presentationSync);
                        // The model-level SyncFrom of the aspect runs before the presentation
                        // callback, so the callback sees the aspect after it has been synced.
                        this.m_presentationSync(aspect);
                    }
                }
            }
        }

        #endregion Internal methods

        #region ApplicationObjectSetting

        /// <summary>
        /// Is only called once when a new instance of an <see cref="ApplicationObjectSettings"/> gets mdlinked to the root of an <see cref="ObjectSettings"/> instance.
        /// Override this method in derived classes to initialize specific application objects after an mdl link.
        /// Associations are not initialized during this phase.
        /// </summary>
        /// <param name="isMetric"></param>
        protected internal virtual void Initialize(bool isMetric) { }

        private IObjectHolder m_parentObjectSettingsHolder = new ObjectHolder();
        internal IObjectHolder ParentObjectSettingsHolder
        {
            get { return m_parentObjectSettingsHolder; }
            set { m_parentObjectSettingsHolder = value; }
        }

        /// <summary>
        /// Gets the <see cref="ObjectSettings"/> instance that defines this <see cref="ApplicationObjectSettings"/> instance.
        /// </summary>
        public ObjectSettings ParentObjectSettings
        {
            get
            {
                // The holder is non-null by default; the cast throws if the referenced object is
                // not an ObjectSettings, and null is returned only when the holder itself was set
                // to null.
                if (this.ParentObjectSettingsHolder != null) return (ObjectSettings)this.ParentObjectSettingsHolder.ObjectReference;
                return null;
            }
        }

        /// <summary>
        /// Declares functionality that gets executed when this <see cref="ApplicationObjectSettings"/>
        /// gets assigned to a <see cref="FeaturizedEntity"/> instance.
        /// </summary>
        /// <param name="objectSpace">The object space of the entity.</param>
        /// <param name="entity"></param>
        /// <param name="info"></param>
        protected internal virtual void OnAssignedToEntity(IObjectTracker objectSpace, FeaturizedEntity entity,
                                                           DependencyCycleInfo info) { }

        /// <summary>
        /// Declares functionality that gets executed when this <see cref="ApplicationObjectSettings"/>
        /// gets unassigned from a <see cref="FeaturizedEntity"/> instance.
        /// </summary>
        /// <param name="objectSpace">The object space of the entity.</param>
        /// <param name="entity"></param>
        /// <param name="info"></param>
        protected internal virtual void OnUnAssignedToEntity(IObjectTracker objectSpace, FeaturizedEntity entity,
                                                             DependencyCycleInfo info) { }

        #region BindAnnotationGroupReferences

        internal void BindAnnotationGroupReferences(IList annotationGroupReferences)
        {
            // Binds the given list by reference, so later changes through this object are applied
            // to the caller's list as well.
            this.m_annotationGroupReferences = annotationGroupReferences;
        }

        #endregion BindAnnotationGroupReferences

        internal IList GrabAnnotationGroupReferences()
        {
            return m_annotationGroupReferences;
        }

        private IList m_annotationGroupReferences = new ArrayList();

        /// <summary>
        /// Returns an <see cref="AnnotationGroupReference"/> with the specified tag if it is defined on this <see cref="ApplicationObjectSettings"/>.
        /// </summary>
        /// <param name="tag"></param>
        /// <returns></returns>
        public AnnotationGroupReference GetAnnotationGroupReference(String tag)
        {
            // Exact, case-sensitive match on the tag. The query runs twice, once for Any and once
            // for First, and returns the first of any duplicates.
            var query = from agr in m_annotationGroupReferences.Cast<AnnotationGroupReference>() where agr.Tag == tag select agr;
            return query.Any() ? query.First() : null;
        }

        AnnotationGroup IAnnotationHost.GetAnnotationGroup(string tag)
        {
            AnnotationGroupReference agr = GetAnnotationGroupReference(tag);
            return agr == null ? null : agr.AnnotationGroup;
        }

        private bool RemoveAnnotationGroup(String tag)
        {
            // Iterates over a snapshot copy so that removing from the live list during the loop
            // does not invalidate the enumeration; every reference with the tag is removed. Equals
            // is called on the item's Tag, so a null Tag throws.
            var query = from item in new ArrayList(m_annotationGroupReferences).Cast<AnnotationGroupReference>() where item.Tag.Equals(tag) select item;
            if (!query.Any())
                return false;
            foreach (var item in query)
            {
                this.m_annotationGroupReferences.Remove(item);
            }
            return true;
        }

        bool IAnnotationHost.RemoveAnnotationGroup(string tag)
        {
            return RemoveAnnotationGroup(tag);
        }

        /// <summary>
        /// Adds an association target and its matching tag.
        /// </summary>
        /// <param name="tag">The tag that identifies that the association target.</param>
        /// <param name="annotationGroup">An <see cref="AnnotationGroup"/> that defines the association target.</param>
        protected AnnotationGroupReference AddAnnotationGroupInternal(String tag, AnnotationGroup annotationGroup)
        {
            // The old group for the tag is removed even when annotationGroup is null. A null group
            // therefore clears the tag and returns a reference that is never stored.
            RemoveAnnotationGroup(tag);
            AnnotationGroupReference aGroupRef = new AnnotationGroupReference(tag, annotationGroup);
            if (annotationGroup != null)
                m_annotationGroupReferences.Add(aGroupRef);
            return aGroupRef;
        }

        /// <summary>
        /// Checks whether the <paramref name="annotationGroup"/> can be associated with the tag.
        /// </summary>
        /// <param name="tag"></param>
        /// <param name="annotationGroup"></param>
        /// <returns></returns>
        protected virtual Boolean CheckAnnotationGroup(String tag, AnnotationGroup annotationGroup)
        {
            return true;
        }

        /// <summary>
        /// Adds an association target and its matching tag.
        /// </summary>
        /// <param name="tag">The tag that identifies that the association target.</param>
        /// <param name="annotationGroup">An <see cref="AnnotationGroup"/> that defines the association target.</param>
        public void AddAnnotationGroup(String tag, AnnotationGroup annotationGroup)
        {
            if (!CheckAnnotationGroup(tag, annotationGroup))
                return;
            AnnotationGroupReference aGroupRef = AddAnnotationGroupInternal(tag, annotationGroup);
            if (annotationGroup != null)
                foreach (AnnotationDefinition annDef in annotationGroup.AnnotationDefinitions)
                    aGroupRef.GetOrCreateRoleOverride(annDef);
        }

        /// <summary>
        /// Returns <c>true</c> if an association target was defined for  the specified tag, <c>false</c> if not.
        /// </summary>
        /// <param name="tag">The tag to find the <see cref="SchemaNameClassNamePair"/> identifing the association target entity type for.</param>
        /// <param name="targetType">The <see cref="SchemaNameClassNamePair"/> to write the entity type to.</param>
        /// <returns></returns>
        public void AddAnnotationGroup(String tag, AnnotationGroup annotationGroup, IEnumerable<OverrideData> dataEnumerable)
        {
            if (!CheckAnnotationGroup(tag, annotationGroup))
                return;
            AnnotationGroupReference aGroupRef = AddAnnotationGroupInternal(tag, annotationGroup);
            if (annotationGroup != null)
                aGroupRef.ApplyOverrides(dataEnumerable);
        }

        public IEnumerable<RoleSetOverrides> GetRoleSetOverrides(String tag)
        {
            AnnotationGroupReference agr = GetAnnotationGroupReference(tag);
            return agr == null ? Enumerable.Empty<RoleSetOverrides>() : agr.RoleSetOverrides;
        }

        public Boolean TryGetRoleOverride(AnnotationGroup grp, AnnotationDefinition annotationDefinition, out RoleSetOverrides roleOverride)
        {
            foreach (AnnotationGroupReference agr in m_annotationGroupReferences.Cast<AnnotationGroupReference>())
                if (agr != null && agr.AnnotationGroup == grp && agr.TryGetRoleOverride(annotationDefinition, out roleOverride))
                    return true;
            roleOverride = null;
            return false;
        }

        protected virtual Boolean TryGetAnnotationTargetTypeInternal(String tag, out SchemaNameClassNamePair targetType)
        {
            targetType = null;
            return false;
        }

        /// <summary>
        /// Returns <c>true</c> if an association target was defined for  the specified tag, <c>false</c> if not.
        /// </summary>
        /// <param name="tag">The tag to find the <see cref="SchemaNameClassNamePair"/> identifier the association target entity type for.</param>
        /// <param name="targetType">The <see cref="SchemaNameClassNamePair"/> to write the entity type to.</param>
        /// <returns></returns>
        public Boolean TryGetAnnotationTargetType(String tag, out SchemaNameClassNamePair targetType)
        {
            return TryGetAnnotationTargetTypeInternal(tag, out targetType);
        }

        #endregion ApplicationObjectSetting
    }
}
