// The other halves of the facade's collection wrappers and formatters: construction over the native collection
// they walk, the current item (built by the engine) and the release of the native collection, through the
// assembly's natives (declared without bodies in Module1.Natives.cs).
using System;

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    partial class AccelerationFormatSettings
    {
        /// <summary>
        /// Releases the native format settings this object holds, at most once per pointer. The
        /// field is cleared right after the release, so a second call, whether from Dispose or from
        /// finalization, finds null and makes no native call.
        /// </summary>
        private unsafe void Cleanup()
        {
            // Reads the field once, so the null test and the release both act on the same value.
            Bentley.Cif.Formatting.AccelerationFormatSettings* p = m_AccelerationFormatSettingP;
            // Null means no settings were attached or they were already released; in either case
            // nothing is freed.
            if (p != null)
            {
                // Returns the pointer to the native side. Managed code must not use the memory it
                // names after this call.
                Module1.AccelerationFormatSettings_Release(p);
                // Clearing the field right after the release turns any later call into a no-op
                // instead of a second release of the same pointer.
                m_AccelerationFormatSettingP = null;
            }
            // Keeps this object reachable until the native release has returned. Without it the
            // runtime may treat the object as dead once its field has been read, and could reclaim
            // or finalize it while the release is still running.
            GC.KeepAlive(this);
        }
    }

    partial class AccelerationFormatter
    {
        /// <summary>
        /// cqu frees the native formatter in m_nativeP using the same steps: read once, test for
        /// null, release, clear. Repeated calls therefore release the pointer only once.
        /// </summary>
        private unsafe void cqu()
        {
            Bentley.Cif.GeometryModel.SDK.AccelerationFormatter* p = m_nativeP;
            if (p != null)
            {
                // Hands the formatter back to the native side; the next line drops the managed
                // copy of the pointer.
                Module1.AccelerationFormatter_Release(p);
                m_nativeP = null;
            }
            // Holds this formatter alive until the native release has finished with the pointer
            // read from it.
            GC.KeepAlive(this);
        }
    }

    partial class ExaggerationSettingsCommonPanel
    {
        /// <summary>Lists the exaggerations the engine offers in the box.</summary>
        private void FillExaggerationValues()
        {
            // Clearing first means a refill shows each value once rather than adding the values
            // again after the old entries.
            m_exaggerationBox.Items.Clear();
            // Entries follow the order the engine returns them in. Each is formatted with the
            // current culture, so 2.5 shows as "2.5" under a culture that uses a decimal point and
            // "2,5" under one that uses a comma. An empty list leaves the box empty.
            foreach (double exaggeration in CifGeometryModel.GetExaggerationValues())
                m_exaggerationBox.Items.Add(exaggeration.ToString());
        }
    }

    partial class SlopeFormatter
    {
        /// <summary>
        /// Frees the native slope formatter. Clearing m_nativeP afterwards makes repeated calls
        /// harmless.
        /// </summary>
        private unsafe void InternalDispose()
        {
            Bentley.Cif.GeometryModel.SDK.SlopeFormatter* p = m_nativeP;
            if (p != null)
            {
                // After this release the pointer is no longer valid, which is why the next line
                // clears it.
                Module1.SlopeFormatter_Release(p);
                m_nativeP = null;
            }
            // Keeps the formatter reachable until the release call has returned.
            GC.KeepAlive(this);
        }
    }

    partial class VelocityFormatSettings
    {
        /// <summary>
        /// Frees the native velocity settings the same way the acceleration settings are freed:
        /// read once, test for null, release, clear.
        /// </summary>
        private unsafe void Cleanup()
        {
            Bentley.Cif.Formatting.VelocityFormatSettings* p = m_velocityFormatSettingP;
            if (p != null)
            {
                // Releases through the velocity-specific native; each wrapper type has its own
                // release function.
                Module1.VelocityFormatSettings_Release(p);
                m_velocityFormatSettingP = null;
            }
            // Holds this object alive across the native release.
            GC.KeepAlive(this);
        }
    }

    partial class VelocityFormatter
    {
        /// <summary>
        /// Frees the native velocity formatter; a second call finds m_nativeP null and does
        /// nothing.
        /// </summary>
        private unsafe void DestroyInstance()
        {
            // The global:: prefix makes the type name resolve from the root namespace, not from
            // the enclosing Bentley.RalmeNo namespaces.
            global::Bentley.Cif.GeometryModel.SDK.VelocityFormatter* p = m_nativeP;
            if (p != null)
            {
                Module1.VelocityFormatter_Release(p);
                m_nativeP = null;
            }
            // Keeps this formatter reachable until the native release has returned.
            GC.KeepAlive(this);
        }
    }

}

namespace Bentley.RalmeNo.SDK
{
    partial class AlignmentCollectionWrapper
    {
        /// <summary>
        /// Keeps the native alignment collection pointer in m_col. From then on ReleaseCollection
        /// is the place that hands it back. A null pointer is stored as is, and the release then
        /// skips it.
        /// </summary>
        internal unsafe AlignmentCollectionWrapper(global::Bentley.Cif.SDK.AlignmentAdaptor* col)
        {
            m_col = (Bentley.Cif.SDK.AlignmentAdaptor*)col;
        }

        /// <summary>
        /// Asks the engine for the alignment at the native collection's current position. It passes
        /// m_col without checking it, so call it only while the collection is still held, before
        /// ReleaseCollection has run.
        /// </summary>
        internal unsafe global::Bentley.RalmeNo.GeometryModel.SDK.Alignment GetCurrent()
        {
            global::Bentley.RalmeNo.GeometryModel.SDK.Alignment r = Module1.AlignmentCollectionWrapper_GetCurrent(m_col);
            // Placed after the native call so the wrapper, and with it the collection, stays alive
            // until the engine has built the result.
            GC.KeepAlive(this);
            return r;
        }

        /// <summary>
        /// Frees the alignment collection once; clearing m_col afterwards makes later calls do
        /// nothing.
        /// </summary>
        private unsafe void ReleaseCollection()
        {
            Bentley.Cif.SDK.AlignmentAdaptor* p = m_col;
            if (p != null)
            {
                Module1.AlignmentCollectionWrapper_Release(p);
                m_col = null;
            }
            GC.KeepAlive(this);
        }
    }

    partial class AnnotationCollectionBase
    {
        /// <summary>
        /// Stores the native annotation collection. DeleteNativeCollection later releases it, and
        /// GetCurrent reads from it until then.
        /// </summary>
        internal unsafe AnnotationCollectionBase(global::Bentley.Cif.SDK.AnnotationNativeCollection* col)
        {
            m_col = (Bentley.Cif.SDK.AnnotationNativeCollection*)col;
        }

        /// <summary>
        /// Releases the annotation collection once: a second call finds m_col null and skips the
        /// native call.
        /// </summary>
        private unsafe void DeleteNativeCollection()
        {
            Bentley.Cif.SDK.AnnotationNativeCollection* p = m_col;
            if (p != null)
            {
                // The release native for annotation collections; the next line clears the field so
                // the pointer is never released twice.
                Module1.AnnotationCollectionBase_Release(p);
                m_col = null;
            }
            GC.KeepAlive(this);
        }

        /// <summary>
        /// Returns the annotation at the collection's current position as the engine builds it.
        /// Valid only while m_col is held.
        /// </summary>
        internal unsafe global::Bentley.RalmeNo.GeometryModel.SDK.Annotation GetCurrent()
        {
            global::Bentley.RalmeNo.GeometryModel.SDK.Annotation r = Module1.AnnotationCollectionBase_GetCurrent(m_col);
            // Holds the wrapper alive until the native call that reads m_col has returned.
            GC.KeepAlive(this);
            return r;
        }
    }

    partial class AnnotationDefinitionEnumerator
    {
        /// <summary>
        /// Stores the pointer of type cu that the annotation definitions are read from.
        /// </summary>
        internal unsafe AnnotationDefinitionEnumerator(global::Bentley.Cif.SDK.cu* col)
        {
            m_col = (Bentley.Cif.SDK.cu*)col;
        }

        /// <summary>
        /// cms releases the cu pointer through the annotation definition release native, once per
        /// pointer.
        /// </summary>
        private unsafe void cms()
        {
            Bentley.Cif.SDK.cu* p = m_col;
            if (p != null)
            {
                Module1.AnnotationDefinitionEnumerator_Release(p);
                m_col = null;
            }
            GC.KeepAlive(this);
        }

        /// <summary>
        /// Returns the annotation definition at the current position. Use it before cms has cleared
        /// m_col.
        /// </summary>
        internal unsafe global::Bentley.RalmeNo.GeometryModel.SDK.AnnotationDefinition GetCurrent()
        {
            global::Bentley.RalmeNo.GeometryModel.SDK.AnnotationDefinition r = Module1.AnnotationDefinitionEnumerator_GetCurrent(m_col);
            GC.KeepAlive(this);
            return r;
        }
    }

    partial class AnnotationGroupEnumerator
    {
        /// <summary>
        /// Stores the pointer of type da that the annotation groups are walked from.
        /// </summary>
        internal unsafe AnnotationGroupEnumerator(global::Bentley.Cif.SDK.da* col)
        {
            m_col = (Bentley.Cif.SDK.da*)col;
        }

        /// <summary>
        /// cmy frees the da pointer at most once; the cleared field turns repeated calls into
        /// no-ops.
        /// </summary>
        private unsafe void cmy()
        {
            Bentley.Cif.SDK.da* p = m_col;
            if (p != null)
            {
                Module1.AnnotationGroupEnumerator_Release(p);
                m_col = null;
            }
            GC.KeepAlive(this);
        }

        /// <summary>
        /// Gets the annotation group at the current position from the engine; the KeepAlive that
        /// follows covers the whole native call.
        /// </summary>
        internal unsafe global::Bentley.RalmeNo.GeometryModel.SDK.AnnotationGroup GetCurrent()
        {
            global::Bentley.RalmeNo.GeometryModel.SDK.AnnotationGroup r = Module1.AnnotationGroupEnumerator_GetCurrent(m_col);
            GC.KeepAlive(this);
            return r;
        }
    }

    partial class AnnotationGroupReferenceCollectionBase
    {
        /// <summary>
        /// Releases the native collection of annotation group references; the null test lets this
        /// run more than once.
        /// </summary>
        private unsafe void DeleteNativeCollection()
        {
            Bentley.Cif.SDK.AnnotationGroupReferenceNativeCollection* p = m_col;
            if (p != null)
            {
                Module1.AnnotationGroupReferenceCollectionBase_Release(p);
                m_col = null;
            }
            GC.KeepAlive(this);
        }
    }

    partial class AnnotationProcessingGroupCollectionBase
    {
        /// <summary>
        /// Frees the native annotation processing group collection, then clears m_col so nothing is
        /// released twice.
        /// </summary>
        private unsafe void DeleteNativeCollection()
        {
            Bentley.Cif.SDK.AnnotationProcessingGroupNativeCollection* p = m_col;
            if (p != null)
            {
                Module1.AnnotationProcessingGroupCollectionBase_Release(p);
                m_col = null;
            }
            GC.KeepAlive(this);
        }
    }

    partial class ApplicationObjectSettingsAdaptorEnumerator
    {
        /// <summary>
        /// Stores the pointer of type cy that application object settings are read from.
        /// </summary>
        internal unsafe ApplicationObjectSettingsAdaptorEnumerator(global::Bentley.Cif.SDK.cy* col)
        {
            m_col = (Bentley.Cif.SDK.cy*)col;
        }

        /// <summary>
        /// cmw releases the cy pointer once, through the adaptor enumerator's own release native.
        /// </summary>
        private unsafe void cmw()
        {
            Bentley.Cif.SDK.cy* p = m_col;
            if (p != null)
            {
                Module1.ApplicationObjectSettingsAdaptorEnumerator_Release(p);
                m_col = null;
            }
            GC.KeepAlive(this);
        }

        /// <summary>
        /// Returns the application object settings at the current position, built by the engine;
        /// m_col must still be held.
        /// </summary>
        internal unsafe global::Bentley.RalmeNo.GeometryModel.SDK.ApplicationObjectSettings GetCurrent()
        {
            global::Bentley.RalmeNo.GeometryModel.SDK.ApplicationObjectSettings r = Module1.ApplicationObjectSettingsAdaptorEnumerator_GetCurrent(m_col);
            GC.KeepAlive(this);
            return r;
        }
    }

    partial class ApplicationObjectSettingsEnumerator
    {
        /// <summary>
        /// cmv frees the cx pointer; the pointer type and the release native both differ from those
        /// of the adaptor enumerator above.
        /// </summary>
        private unsafe void cmv()
        {
            Bentley.Cif.SDK.cx* p = m_col;
            if (p != null)
            {
                Module1.ApplicationObjectSettingsEnumerator_Release(p);
                m_col = null;
            }
            GC.KeepAlive(this);
        }
    }

    partial class CantCollectionBase
    {
        /// <summary>
        /// Stores the native cant collection that GetCurrent reads and Release frees.
        /// </summary>
        internal unsafe CantCollectionBase(global::Bentley.Cif.SDK.NativeCantCollection* col)
        {
            m_col = (Bentley.Cif.SDK.NativeCantCollection*)col;
        }

        /// <summary>
        /// Reads the cant at the collection's current position. Call it before Release, which
        /// clears m_col.
        /// </summary>
        internal unsafe global::Bentley.RalmeNo.GeometryModel.SDK.Cant GetCurrent()
        {
            global::Bentley.RalmeNo.GeometryModel.SDK.Cant r = Module1.CantCollectionBase_GetCurrent(m_col);
            GC.KeepAlive(this);
            return r;
        }

        /// <summary>
        /// Frees the cant collection once; a null field means it is already gone.
        /// </summary>
        private unsafe void Release()
        {
            Bentley.Cif.SDK.NativeCantCollection* p = m_col;
            if (p != null)
            {
                Module1.CantCollectionBase_Release(p);
                m_col = null;
            }
            GC.KeepAlive(this);
        }
    }

    partial class CantStationPointCollectionBase
    {
        /// <summary>
        /// Stores the native cant station point collection.
        /// </summary>
        internal unsafe CantStationPointCollectionBase(global::Bentley.Cif.SDK.NativeCantStationPointCollection* col)
        {
            m_col = (Bentley.Cif.SDK.NativeCantStationPointCollection*)col;
        }

        /// <summary>
        /// Returns the cant station point at the current position; the result is whatever the
        /// engine builds from m_col.
        /// </summary>
        internal unsafe global::Bentley.RalmeNo.GeometryModel.SDK.CantStationPoint GetCurrent()
        {
            global::Bentley.RalmeNo.GeometryModel.SDK.CantStationPoint r = Module1.CantStationPointCollectionBase_GetCurrent(m_col);
            GC.KeepAlive(this);
            return r;
        }

        /// <summary>
        /// Releases the cant station point collection and clears the field so a second call skips
        /// it.
        /// </summary>
        private unsafe void Release()
        {
            Bentley.Cif.SDK.NativeCantStationPointCollection* p = m_col;
            if (p != null)
            {
                Module1.CantStationPointCollectionBase_Release(p);
                m_col = null;
            }
            GC.KeepAlive(this);
        }
    }

    partial class CivilCellCollectionBase
    {
        /// <summary>
        /// Stores the native civil cell collection for GetCurrent and DeleteNativeCollection.
        /// </summary>
        internal unsafe CivilCellCollectionBase(global::Bentley.Cif.SDK.CivilCellNativeCollection* col)
        {
            m_col = (Bentley.Cif.SDK.CivilCellNativeCollection*)col;
        }

        /// <summary>
        /// Frees the civil cell collection at most once by clearing m_col after the native release.
        /// </summary>
        private unsafe void DeleteNativeCollection()
        {
            Bentley.Cif.SDK.CivilCellNativeCollection* p = m_col;
            if (p != null)
            {
                Module1.CivilCellCollectionBase_Release(p);
                m_col = null;
            }
            GC.KeepAlive(this);
        }

        /// <summary>
        /// Returns the civil cell at the current position; valid only while the collection is held.
        /// </summary>
        internal unsafe global::Bentley.RalmeNo.GeometryModel.SDK.CivilCell GetCurrent()
        {
            global::Bentley.RalmeNo.GeometryModel.SDK.CivilCell r = Module1.CivilCellCollectionBase_GetCurrent(m_col);
            GC.KeepAlive(this);
            return r;
        }
    }

    partial class CorridorAdaptorBase
    {
        /// <summary>
        /// Frees the native corridor collection through the corridor adaptor's release native, once
        /// per pointer.
        /// </summary>
        private unsafe void ReleaseNative()
        {
            Bentley.Cif.SDK.CorridorCollection* p = m_col;
            if (p != null)
            {
                Module1.CorridorAdaptorBase_Release(p);
                m_col = null;
            }
            GC.KeepAlive(this);
        }
    }

    partial class CorridorSurfaceEnumeratorBase
    {
        /// <summary>
        /// Stores the pointer of type kn that corridor surfaces are walked from.
        /// </summary>
        internal unsafe CorridorSurfaceEnumeratorBase(global::Bentley.Cif.SDK.kn* col)
        {
            m_col = (Bentley.Cif.SDK.kn*)col;
        }

        /// <summary>
        /// Returns the corridor surface at the current position. KeepAlive follows the native call
        /// so the kn pointer stays owned throughout it.
        /// </summary>
        internal unsafe global::Bentley.RalmeNo.GeometryModel.SDK.CorridorSurface GetCurrent()
        {
            global::Bentley.RalmeNo.GeometryModel.SDK.CorridorSurface r = Module1.CorridorSurfaceEnumeratorBase_GetCurrent(m_col);
            GC.KeepAlive(this);
            return r;
        }

        /// <summary>
        /// Releases the kn pointer once and clears the field.
        /// </summary>
        private unsafe void ReleaseCollection()
        {
            Bentley.Cif.SDK.kn* p = m_col;
            if (p != null)
            {
                Module1.CorridorSurfaceEnumeratorBase_Release(p);
                m_col = null;
            }
            GC.KeepAlive(this);
        }
    }

    partial class CrossSectionCollectionBase
    {
        /// <summary>
        /// Frees the native cross section collection; repeated calls find null and do nothing.
        /// </summary>
        private unsafe void Release()
        {
            Bentley.Cif.SDK.NativeCrossSectionCollection* p = m_col;
            if (p != null)
            {
                Module1.CrossSectionCollectionBase_Release(p);
                m_col = null;
            }
            GC.KeepAlive(this);
        }
    }

    partial class CurveWideningCollectionWrapper
    {
        /// <summary>
        /// Stores the native curve widening adaptor that this wrapper walks.
        /// </summary>
        internal unsafe CurveWideningCollectionWrapper(global::Bentley.Cif.SDK.CurveWideningAdaptor* col)
        {
            m_col = (Bentley.Cif.SDK.CurveWideningAdaptor*)col;
        }

        /// <summary>
        /// Returns the curve widening at the adaptor's current position; call it before
        /// ReleaseCollection.
        /// </summary>
        internal unsafe global::Bentley.RalmeNo.GeometryModel.SDK.CurveWidening GetCurrent()
        {
            global::Bentley.RalmeNo.GeometryModel.SDK.CurveWidening r = Module1.CurveWideningCollectionWrapper_GetCurrent(m_col);
            GC.KeepAlive(this);
            return r;
        }

        /// <summary>
        /// Hands the curve widening adaptor back to the native side once, then clears m_col.
        /// </summary>
        private unsafe void ReleaseCollection()
        {
            Bentley.Cif.SDK.CurveWideningAdaptor* p = m_col;
            if (p != null)
            {
                Module1.CurveWideningCollectionWrapper_Release(p);
                m_col = null;
            }
            GC.KeepAlive(this);
        }
    }

    partial class DesignSpeedCollectionCursor
    {
        /// <summary>
        /// Stores the native design speed collection for this cursor.
        /// </summary>
        internal unsafe DesignSpeedCollectionCursor(global::Bentley.Cif.SDK.DesignSpeedCollection* col)
        {
            m_col = (Bentley.Cif.SDK.DesignSpeedCollection*)col;
        }

        /// <summary>
        /// Returns the design speed at the cursor's current position, as built by the engine.
        /// </summary>
        internal unsafe global::Bentley.RalmeNo.GeometryModel.SDK.DesignSpeed GetCurrent()
        {
            global::Bentley.RalmeNo.GeometryModel.SDK.DesignSpeed r = Module1.DesignSpeedCollectionCursor_GetCurrent(m_col);
            GC.KeepAlive(this);
            return r;
        }

        /// <summary>
        /// Frees the design speed collection once; the cleared field makes later calls harmless.
        /// </summary>
        private unsafe void ReleaseCollection()
        {
            Bentley.Cif.SDK.DesignSpeedCollection* p = m_col;
            if (p != null)
            {
                Module1.DesignSpeedCollectionCursor_Release(p);
                m_col = null;
            }
            GC.KeepAlive(this);
        }
    }

    partial class EndConditionCollectionWrapper
    {
        /// <summary>
        /// Stores the native end condition exception adaptor.
        /// </summary>
        internal unsafe EndConditionCollectionWrapper(global::Bentley.Cif.SDK.EndConditionExceptionAdaptor* col)
        {
            m_col = (Bentley.Cif.SDK.EndConditionExceptionAdaptor*)col;
        }

        /// <summary>
        /// Returns the end condition exception at the current position; m_col must not have been
        /// released yet.
        /// </summary>
        internal unsafe global::Bentley.RalmeNo.GeometryModel.SDK.EndConditionException GetCurrent()
        {
            global::Bentley.RalmeNo.GeometryModel.SDK.EndConditionException r = Module1.EndConditionCollectionWrapper_GetCurrent(m_col);
            GC.KeepAlive(this);
            return r;
        }

        /// <summary>
        /// Releases the end condition adaptor and clears the pointer so it is freed only once.
        /// </summary>
        private unsafe void ReleaseCollection()
        {
            Bentley.Cif.SDK.EndConditionExceptionAdaptor* p = m_col;
            if (p != null)
            {
                Module1.EndConditionCollectionWrapper_Release(p);
                m_col = null;
            }
            GC.KeepAlive(this);
        }
    }

    partial class FeatureDefinitionEnumerator
    {
        /// <summary>
        /// Stores the pointer of type cz that feature definitions come from.
        /// </summary>
        internal unsafe FeatureDefinitionEnumerator(global::Bentley.Cif.SDK.cz* col)
        {
            m_col = (Bentley.Cif.SDK.cz*)col;
        }

        /// <summary>
        /// cmx frees the cz pointer through the feature definition release native, at most once.
        /// </summary>
        private unsafe void cmx()
        {
            Bentley.Cif.SDK.cz* p = m_col;
            if (p != null)
            {
                Module1.FeatureDefinitionEnumerator_Release(p);
                m_col = null;
            }
            GC.KeepAlive(this);
        }

        /// <summary>
        /// Returns the feature definition at the current position from the engine.
        /// </summary>
        internal unsafe global::Bentley.RalmeNo.GeometryModel.SDK.FeatureDefinition GetCurrent()
        {
            global::Bentley.RalmeNo.GeometryModel.SDK.FeatureDefinition r = Module1.FeatureDefinitionEnumerator_GetCurrent(m_col);
            GC.KeepAlive(this);
            return r;
        }
    }

    partial class FeaturizedCollectionWrapper
    {
        /// <summary>
        /// Stores the native featurized collection; the global-qualified name resolves from the
        /// root namespace.
        /// </summary>
        internal unsafe FeaturizedCollectionWrapper(global::Bentley.Cif.SDK.NativeFeaturizedCollection* col)
        {
            m_col = (global::Bentley.Cif.SDK.NativeFeaturizedCollection*)col;
        }

        /// <summary>
        /// clr releases the featurized collection; clearing m_col after the call means a second clr
        /// does nothing.
        /// </summary>
        private unsafe void clr()
        {
            global::Bentley.Cif.SDK.NativeFeaturizedCollection* p = m_col;
            if (p != null)
            {
                Module1.FeaturizedCollectionWrapper_Release(p);
                m_col = null;
            }
            GC.KeepAlive(this);
        }

        /// <summary>
        /// Returns the featurized model entity at the current position; call it before clr has run.
        /// </summary>
        internal unsafe global::Bentley.RalmeNo.GeometryModel.SDK.FeaturizedModelEntity GetCurrent()
        {
            global::Bentley.RalmeNo.GeometryModel.SDK.FeaturizedModelEntity r = Module1.FeaturizedCollectionWrapper_GetCurrent(m_col);
            GC.KeepAlive(this);
            return r;
        }
    }

    partial class FlowModelComponentAdaptorBase
    {
        /// <summary>
        /// Stores the native flow model component collection.
        /// </summary>
        internal unsafe FlowModelComponentAdaptorBase(global::Bentley.Cif.SDK.FlowModelComponentCollection* col)
        {
            m_col = (Bentley.Cif.SDK.FlowModelComponentCollection*)col;
        }

        /// <summary>
        /// Returns the flow model component at the current position, built by the engine from
        /// m_col.
        /// </summary>
        internal unsafe global::Bentley.RalmeNo.GeometryModel.SDK.FlowModelComponent GetCurrent()
        {
            global::Bentley.RalmeNo.GeometryModel.SDK.FlowModelComponent r = Module1.FlowModelComponentAdaptorBase_GetCurrent(m_col);
            GC.KeepAlive(this);
            return r;
        }

        /// <summary>
        /// Frees the flow model component collection once.
        /// </summary>
        private unsafe void ReleaseNative()
        {
            Bentley.Cif.SDK.FlowModelComponentCollection* p = m_col;
            if (p != null)
            {
                Module1.FlowModelComponentAdaptorBase_Release(p);
                m_col = null;
            }
            GC.KeepAlive(this);
        }
    }

    partial class GeometricSpaceCollectionBase
    {
        /// <summary>
        /// clw frees the native geometric space collection and clears the field so it is released
        /// only once.
        /// </summary>
        private unsafe void clw()
        {
            global::Bentley.Cif.SDK.NativeGeometricSpaceCollection* p = m_col;
            if (p != null)
            {
                Module1.GeometricSpaceCollectionBase_Release(p);
                m_col = null;
            }
            GC.KeepAlive(this);
        }
    }

    partial class GeometryPresentationEnumerator
    {
        /// <summary>
        /// Stores the pointer of type cv that geometry presentations are read from.
        /// </summary>
        internal unsafe GeometryPresentationEnumerator(global::Bentley.Cif.SDK.cv* col)
        {
            m_col = (Bentley.Cif.SDK.cv*)col;
        }

        /// <summary>
        /// cmt releases the cv pointer once through the geometry presentation release native.
        /// </summary>
        private unsafe void cmt()
        {
            Bentley.Cif.SDK.cv* p = m_col;
            if (p != null)
            {
                Module1.GeometryPresentationEnumerator_Release(p);
                m_col = null;
            }
            GC.KeepAlive(this);
        }

        /// <summary>
        /// Returns the geometry presentation at the current position while the cv pointer is held.
        /// </summary>
        internal unsafe global::Bentley.RalmeNo.GeometryModel.SDK.GeometryPresentation GetCurrent()
        {
            global::Bentley.RalmeNo.GeometryModel.SDK.GeometryPresentation r = Module1.GeometryPresentationEnumerator_GetCurrent(m_col);
            GC.KeepAlive(this);
            return r;
        }
    }

    partial class ImportedEntitiesAdaptorBase
    {
        /// <summary>
        /// Frees the native collection of imported entities; the null test makes repeated calls
        /// no-ops.
        /// </summary>
        private unsafe void ReleaseNative()
        {
            Bentley.Cif.SDK.ImportedEntitiesCollection* p = m_col;
            if (p != null)
            {
                Module1.ImportedEntitiesAdaptorBase_Release(p);
                m_col = null;
            }
            GC.KeepAlive(this);
        }
    }

    partial class ImportedEntityAdaptorBase
    {
        /// <summary>
        /// Stores the native imported entity collection for GetCurrent and ReleaseNative.
        /// </summary>
        internal unsafe ImportedEntityAdaptorBase(global::Bentley.Cif.SDK.ImportedEntityCollection* col)
        {
            m_col = (Bentley.Cif.SDK.ImportedEntityCollection*)col;
        }

        /// <summary>
        /// Returns the imported entity at the current position; valid until ReleaseNative clears
        /// m_col.
        /// </summary>
        internal unsafe global::Bentley.RalmeNo.GeometryModel.SDK.ImportedEntity GetCurrent()
        {
            global::Bentley.RalmeNo.GeometryModel.SDK.ImportedEntity r = Module1.ImportedEntityAdaptorBase_GetCurrent(m_col);
            GC.KeepAlive(this);
            return r;
        }

        /// <summary>
        /// Releases the imported entity collection once, using a different release native from the
        /// plural imported entities adaptor.
        /// </summary>
        private unsafe void ReleaseNative()
        {
            Bentley.Cif.SDK.ImportedEntityCollection* p = m_col;
            if (p != null)
            {
                Module1.ImportedEntityAdaptorBase_Release(p);
                m_col = null;
            }
            GC.KeepAlive(this);
        }
    }

    partial class ItemCollectionBase
    {
        /// <summary>
        /// Frees the native item collection, then clears m_col to prevent a second release.
        /// </summary>
        private unsafe void Release()
        {
            Bentley.Cif.SDK.NativeItemCollection* p = m_col;
            if (p != null)
            {
                Module1.ItemCollectionBase_Release(p);
                m_col = null;
            }
            GC.KeepAlive(this);
        }
    }

    partial class KeyStationListCollectionBase
    {
        /// <summary>
        /// Stores the native key station list collection.
        /// </summary>
        internal unsafe KeyStationListCollectionBase(global::Bentley.Cif.SDK.NativeKeyStationListCollection* col)
        {
            m_col = (global::Bentley.Cif.SDK.NativeKeyStationListCollection*)col;
        }

        /// <summary>
        /// cly releases the key station list collection at most once.
        /// </summary>
        private unsafe void cly()
        {
            global::Bentley.Cif.SDK.NativeKeyStationListCollection* p = m_col;
            if (p != null)
            {
                Module1.KeyStationListCollectionBase_Release(p);
                m_col = null;
            }
            GC.KeepAlive(this);
        }

        /// <summary>
        /// Returns the key station list at the current position, as the engine builds it.
        /// </summary>
        internal unsafe global::Bentley.RalmeNo.GeometryModel.SDK.KeyStationList GetCurrent()
        {
            global::Bentley.RalmeNo.GeometryModel.SDK.KeyStationList r = Module1.KeyStationListCollectionBase_GetCurrent(m_col);
            GC.KeepAlive(this);
            return r;
        }
    }

    partial class KeyStationListSetCollectionBase
    {
        /// <summary>
        /// clz frees the native key station list set collection and clears the field afterwards.
        /// </summary>
        private unsafe void clz()
        {
            global::Bentley.Cif.SDK.NativeKeyStationListSetCollection* p = m_col;
            if (p != null)
            {
                Module1.KeyStationListSetCollectionBase_Release(p);
                m_col = null;
            }
            GC.KeepAlive(this);
        }
    }

    partial class KeyStationPointCollectionBase
    {
        /// <summary>
        /// Stores the native key station point collection.
        /// </summary>
        internal unsafe KeyStationPointCollectionBase(global::Bentley.Cif.SDK.NativeKeyStationPointCollection* col)
        {
            m_col = (global::Bentley.Cif.SDK.NativeKeyStationPointCollection*)col;
        }

        /// <summary>
        /// clx releases the key station point collection; a second call sees null and skips the
        /// release.
        /// </summary>
        private unsafe void clx()
        {
            global::Bentley.Cif.SDK.NativeKeyStationPointCollection* p = m_col;
            if (p != null)
            {
                Module1.KeyStationPointCollectionBase_Release(p);
                m_col = null;
            }
            GC.KeepAlive(this);
        }

        /// <summary>
        /// Returns the key station point at the current position; call it before clx.
        /// </summary>
        internal unsafe global::Bentley.RalmeNo.GeometryModel.SDK.KeyStationPoint GetCurrent()
        {
            global::Bentley.RalmeNo.GeometryModel.SDK.KeyStationPoint r = Module1.KeyStationPointCollectionBase_GetCurrent(m_col);
            GC.KeepAlive(this);
            return r;
        }
    }

    partial class LinearAssociatedSpaceCollectionCursor
    {
        /// <summary>
        /// Stores the native linear associated space collection for this cursor.
        /// </summary>
        internal unsafe LinearAssociatedSpaceCollectionCursor(global::Bentley.Cif.SDK.LinearAssociatedSpaceCollection* col)
        {
            m_col = (Bentley.Cif.SDK.LinearAssociatedSpaceCollection*)col;
        }

        /// <summary>
        /// Returns the linear associated space at the cursor's position; m_col must still be held.
        /// </summary>
        internal unsafe global::Bentley.RalmeNo.GeometryModel.SDK.LinearAssociatedSpace GetCurrent()
        {
            global::Bentley.RalmeNo.GeometryModel.SDK.LinearAssociatedSpace r = Module1.LinearAssociatedSpaceCollectionCursor_GetCurrent(m_col);
            GC.KeepAlive(this);
            return r;
        }

        /// <summary>
        /// Frees the linear associated space collection once.
        /// </summary>
        private unsafe void ReleaseCollection()
        {
            Bentley.Cif.SDK.LinearAssociatedSpaceCollection* p = m_col;
            if (p != null)
            {
                Module1.LinearAssociatedSpaceCollectionCursor_Release(p);
                m_col = null;
            }
            GC.KeepAlive(this);
        }
    }

    partial class LinearEntity3dCollectionBase
    {
        /// <summary>
        /// Stores the native 3D linear collection.
        /// </summary>
        internal unsafe LinearEntity3dCollectionBase(global::Bentley.Cif.SDK.NativeLinear3dCollection* col)
        {
            m_col = (Bentley.Cif.SDK.NativeLinear3dCollection*)col;
        }

        /// <summary>
        /// Returns the 3D linear entity at the current position, built by the engine.
        /// </summary>
        internal unsafe global::Bentley.RalmeNo.GeometryModel.SDK.LinearEntity3d GetCurrent()
        {
            global::Bentley.RalmeNo.GeometryModel.SDK.LinearEntity3d r = Module1.LinearEntity3dCollectionBase_GetCurrent(m_col);
            GC.KeepAlive(this);
            return r;
        }

        /// <summary>
        /// Releases the 3D linear collection and clears m_col so the pointer is freed only once.
        /// </summary>
        private unsafe void Release()
        {
            Bentley.Cif.SDK.NativeLinear3dCollection* p = m_col;
            if (p != null)
            {
                Module1.LinearEntity3dCollectionBase_Release(p);
                m_col = null;
            }
            GC.KeepAlive(this);
        }
    }

    partial class NamedBoundaryCollectionWrapper
    {
        /// <summary>
        /// Frees the native named boundary adaptor once; the null test covers repeated calls.
        /// </summary>
        private unsafe void ReleaseCollection()
        {
            Bentley.Cif.SDK.NamedBoundaryAdaptor* p = m_col;
            if (p != null)
            {
                Module1.NamedBoundaryCollectionWrapper_Release(p);
                m_col = null;
            }
            GC.KeepAlive(this);
        }
    }

    partial class NativeAlignmentEnumeratorBase
    {
        /// <summary>
        /// Frees the native alignment collection held by this enumerator base, through its own
        /// release native rather than the alignment collection wrapper's.
        /// </summary>
        private unsafe void DisposeCollection()
        {
            Bentley.Cif.SDK.NativeAlignmentCollection* p = m_col;
            if (p != null)
            {
                Module1.NativeAlignmentEnumeratorBase_Release(p);
                m_col = null;
            }
            GC.KeepAlive(this);
        }
    }

    partial class NativeCollection
    {
        /// <summary>
        /// Stores the pointer of type ko. Although this managed class is named NativeCollection,
        /// the items it yields are corridors.
        /// </summary>
        internal unsafe NativeCollection(global::Bentley.Cif.SDK.ko* col)
        {
            m_col = (Bentley.Cif.SDK.ko*)col;
        }

        /// <summary>
        /// cxj releases the ko pointer once, then clears it.
        /// </summary>
        private unsafe void cxj()
        {
            Bentley.Cif.SDK.ko* p = m_col;
            if (p != null)
            {
                Module1.NativeCollection_Release(p);
                m_col = null;
            }
            GC.KeepAlive(this);
        }

        /// <summary>
        /// Returns the corridor at the current position of the ko collection; valid before cxj has
        /// run.
        /// </summary>
        internal unsafe global::Bentley.RalmeNo.GeometryModel.SDK.Corridor GetCurrent()
        {
            global::Bentley.RalmeNo.GeometryModel.SDK.Corridor r = Module1.NativeCollection_GetCurrent(m_col);
            GC.KeepAlive(this);
            return r;
        }
    }

    partial class NativeCollectionCursor
    {
        /// <summary>
        /// Frees a Bentley.Cif.SDK.NativeCollection pointer through the cursor's release native.
        /// The enumerator below holds the same pointer type but releases it through a different
        /// native.
        /// </summary>
        private unsafe void ReleaseCollection()
        {
            Bentley.Cif.SDK.NativeCollection* p = m_col;
            if (p != null)
            {
                Module1.NativeCollectionCursor_Release(p);
                m_col = null;
            }
            GC.KeepAlive(this);
        }
    }

    partial class NativeCollectionEnumerator
    {
        /// <summary>
        /// Frees this enumerator's NativeCollection pointer once, using
        /// NativeCollectionEnumerator_Release.
        /// </summary>
        private unsafe void Cleanup()
        {
            Bentley.Cif.SDK.NativeCollection* p = m_col;
            if (p != null)
            {
                Module1.NativeCollectionEnumerator_Release(p);
                m_col = null;
            }
            GC.KeepAlive(this);
        }
    }

    partial class NativeConicSlopeEnumeratorBase
    {
        /// <summary>
        /// Stores the native conic slope collection.
        /// </summary>
        internal unsafe NativeConicSlopeEnumeratorBase(global::Bentley.Cif.SDK.NativeConicSlopeCollection* col)
        {
            m_col = (Bentley.Cif.SDK.NativeConicSlopeCollection*)col;
        }

        /// <summary>
        /// Releases the conic slope collection and clears the field so later calls do nothing.
        /// </summary>
        private unsafe void DisposeCollection()
        {
            Bentley.Cif.SDK.NativeConicSlopeCollection* p = m_col;
            if (p != null)
            {
                Module1.NativeConicSlopeEnumeratorBase_Release(p);
                m_col = null;
            }
            GC.KeepAlive(this);
        }

        /// <summary>
        /// Returns the conic slope at the current position from the engine.
        /// </summary>
        internal unsafe global::Bentley.RalmeNo.GeometryModel.SDK.ConicSlope GetCurrent()
        {
            global::Bentley.RalmeNo.GeometryModel.SDK.ConicSlope r = Module1.NativeConicSlopeEnumeratorBase_GetCurrent(m_col);
            GC.KeepAlive(this);
            return r;
        }
    }

    partial class NativeKeyStationEnumeratorBase
    {
        /// <summary>
        /// Stores the native key station collection.
        /// </summary>
        internal unsafe NativeKeyStationEnumeratorBase(global::Bentley.Cif.SDK.NativeKeyStationCollection* col)
        {
            m_col = (Bentley.Cif.SDK.NativeKeyStationCollection*)col;
        }

        /// <summary>
        /// Frees the key station collection at most once.
        /// </summary>
        private unsafe void DisposeCollection()
        {
            Bentley.Cif.SDK.NativeKeyStationCollection* p = m_col;
            if (p != null)
            {
                Module1.NativeKeyStationEnumeratorBase_Release(p);
                m_col = null;
            }
            GC.KeepAlive(this);
        }

        /// <summary>
        /// Returns the key station at the current position; call it before DisposeCollection.
        /// </summary>
        internal unsafe global::Bentley.RalmeNo.GeometryModel.SDK.KeyStation GetCurrent()
        {
            global::Bentley.RalmeNo.GeometryModel.SDK.KeyStation r = Module1.NativeKeyStationEnumeratorBase_GetCurrent(m_col);
            GC.KeepAlive(this);
            return r;
        }
    }

    partial class NativeObjectEnumeratorBase
    {
        /// <summary>
        /// Frees the native object collection; the cleared field makes this safe to call again
        /// without a second native release.
        /// </summary>
        private unsafe void _DisposeInternal()
        {
            Bentley.Cif.SDK.NativeObjectCollection* p = m_col;
            if (p != null)
            {
                Module1.NativeObjectEnumeratorBase_Release(p);
                m_col = null;
            }
            GC.KeepAlive(this);
        }
    }

    partial class NativeSequenceCursor
    {
        /// <summary>
        /// Releases the native sequence collection once and clears m_col.
        /// </summary>
        private unsafe void ReleaseCollection()
        {
            Bentley.Cif.SDK.NativeSequenceCollection* p = m_col;
            if (p != null)
            {
                Module1.NativeSequenceCursor_Release(p);
                m_col = null;
            }
            GC.KeepAlive(this);
        }
    }

    partial class NativeSpaceEnumeratorBase
    {
        /// <summary>
        /// Frees the native space collection, skipping the call when the field is already null.
        /// </summary>
        private unsafe void _DisposeInternal()
        {
            Bentley.Cif.SDK.NativeSpaceCollection* p = m_col;
            if (p != null)
            {
                Module1.NativeSpaceEnumeratorBase_Release(p);
                m_col = null;
            }
            GC.KeepAlive(this);
        }
    }

    partial class NativeTemplateDropEnumeratorBase
    {
        /// <summary>
        /// Stores the native template drop collection.
        /// </summary>
        internal unsafe NativeTemplateDropEnumeratorBase(global::Bentley.Cif.SDK.NativeTemplateDropCollection* col)
        {
            m_col = (Bentley.Cif.SDK.NativeTemplateDropCollection*)col;
        }

        /// <summary>
        /// Releases the template drop collection at most once.
        /// </summary>
        private unsafe void DisposeCollection()
        {
            Bentley.Cif.SDK.NativeTemplateDropCollection* p = m_col;
            if (p != null)
            {
                Module1.NativeTemplateDropEnumeratorBase_Release(p);
                m_col = null;
            }
            GC.KeepAlive(this);
        }

        /// <summary>
        /// Returns the template drop at the current position, built by the engine while m_col is
        /// held.
        /// </summary>
        internal unsafe global::Bentley.RalmeNo.GeometryModel.SDK.TemplateDrop GetCurrent()
        {
            global::Bentley.RalmeNo.GeometryModel.SDK.TemplateDrop r = Module1.NativeTemplateDropEnumeratorBase_GetCurrent(m_col);
            GC.KeepAlive(this);
            return r;
        }
    }

    partial class ParametricConstraintEnumeratorBase
    {
        /// <summary>
        /// Stores the pointer of type km that parametric constraints are walked from.
        /// </summary>
        internal unsafe ParametricConstraintEnumeratorBase(global::Bentley.Cif.SDK.km* col)
        {
            m_col = (Bentley.Cif.SDK.km*)col;
        }

        /// <summary>
        /// Returns the parametric constraint at the current position; valid until
        /// ReleaseCollection.
        /// </summary>
        internal unsafe global::Bentley.RalmeNo.GeometryModel.SDK.ParametricConstraint GetCurrent()
        {
            global::Bentley.RalmeNo.GeometryModel.SDK.ParametricConstraint r = Module1.ParametricConstraintEnumeratorBase_GetCurrent(m_col);
            GC.KeepAlive(this);
            return r;
        }

        /// <summary>
        /// Frees the km pointer once and clears it.
        /// </summary>
        private unsafe void ReleaseCollection()
        {
            Bentley.Cif.SDK.km* p = m_col;
            if (p != null)
            {
                Module1.ParametricConstraintEnumeratorBase_Release(p);
                m_col = null;
            }
            GC.KeepAlive(this);
        }
    }

    partial class PlanNamedBoundaryEnumerator
    {
        /// <summary>
        /// beltalor frees the pointer of type ct through the plan named boundary release native,
        /// once per pointer.
        /// </summary>
        private unsafe void beltalor()
        {
            Bentley.Cif.SDK.ct* p = m_col;
            if (p != null)
            {
                Module1.PlanNamedBoundaryEnumerator_Release(p);
                m_col = null;
            }
            GC.KeepAlive(this);
        }
    }

    partial class PointControlEnumeratorBase
    {
        /// <summary>
        /// Stores the pointer of type kj that point controls are read from.
        /// </summary>
        internal unsafe PointControlEnumeratorBase(global::Bentley.Cif.SDK.kj* col)
        {
            m_col = (Bentley.Cif.SDK.kj*)col;
        }

        /// <summary>
        /// Returns the point control at the current position from the engine.
        /// </summary>
        internal unsafe global::Bentley.RalmeNo.GeometryModel.SDK.PointControl GetCurrent()
        {
            global::Bentley.RalmeNo.GeometryModel.SDK.PointControl r = Module1.PointControlEnumeratorBase_GetCurrent(m_col);
            GC.KeepAlive(this);
            return r;
        }

        /// <summary>
        /// Releases the kj pointer at most once.
        /// </summary>
        private unsafe void ReleaseCollection()
        {
            Bentley.Cif.SDK.kj* p = m_col;
            if (p != null)
            {
                Module1.PointControlEnumeratorBase_Release(p);
                m_col = null;
            }
            GC.KeepAlive(this);
        }
    }

    partial class PointEntity2dAdaptorBase
    {
        /// <summary>
        /// Stores the native 2D point entity collection.
        /// </summary>
        internal unsafe PointEntity2dAdaptorBase(global::Bentley.Cif.SDK.PointEntity2dCollection* col)
        {
            m_col = (Bentley.Cif.SDK.PointEntity2dCollection*)col;
        }

        /// <summary>
        /// Returns the 2D point entity at the current position; m_col must still be held.
        /// </summary>
        internal unsafe global::Bentley.RalmeNo.GeometryModel.SDK.PointEntity2d GetCurrent()
        {
            global::Bentley.RalmeNo.GeometryModel.SDK.PointEntity2d r = Module1.PointEntity2dAdaptorBase_GetCurrent(m_col);
            GC.KeepAlive(this);
            return r;
        }

        /// <summary>
        /// Frees the 2D point entity collection and clears the field so it cannot be released
        /// twice.
        /// </summary>
        private unsafe void ReleaseNative()
        {
            Bentley.Cif.SDK.PointEntity2dCollection* p = m_col;
            if (p != null)
            {
                Module1.PointEntity2dAdaptorBase_Release(p);
                m_col = null;
            }
            GC.KeepAlive(this);
        }
    }

    partial class PointEntity3dEnumeratorBase
    {
        /// <summary>
        /// Releases the native 3D point entity collection once. Declaring it before the constructor
        /// changes nothing about how it runs.
        /// </summary>
        private unsafe void _DisposeInternal()
        {
            Bentley.Cif.SDK.NativePointEntity3dCollection* p = m_col;
            if (p != null)
            {
                Module1.PointEntity3dEnumeratorBase_Release(p);
                m_col = null;
            }
            GC.KeepAlive(this);
        }

        /// <summary>
        /// Stores the native 3D point entity collection that _DisposeInternal later frees.
        /// </summary>
        internal unsafe PointEntity3dEnumeratorBase(global::Bentley.Cif.SDK.NativePointEntity3dCollection* col)
        {
            m_col = (Bentley.Cif.SDK.NativePointEntity3dCollection*)col;
        }

        /// <summary>
        /// Returns the 3D point entity at the current position; call it before _DisposeInternal.
        /// </summary>
        internal unsafe global::Bentley.RalmeNo.GeometryModel.SDK.PointEntity3d GetCurrent()
        {
            global::Bentley.RalmeNo.GeometryModel.SDK.PointEntity3d r = Module1.PointEntity3dEnumeratorBase_GetCurrent(m_col);
            GC.KeepAlive(this);
            return r;
        }
    }

    partial class PointGeometryPresentationEnumerator
    {
        /// <summary>
        /// cmu frees the pointer of type cw through the point geometry presentation release native,
        /// once.
        /// </summary>
        private unsafe void cmu()
        {
            Bentley.Cif.SDK.cw* p = m_col;
            if (p != null)
            {
                Module1.PointGeometryPresentationEnumerator_Release(p);
                m_col = null;
            }
            GC.KeepAlive(this);
        }
    }

    partial class PointGroupEnumeratorBase
    {
        /// <summary>
        /// Frees the native point group collection; a second call finds null and does nothing.
        /// </summary>
        private unsafe void _DisposeInternal()
        {
            Bentley.Cif.SDK.NativePointGroupCollection* p = m_col;
            if (p != null)
            {
                Module1.PointGroupEnumeratorBase_Release(p);
                m_col = null;
            }
            GC.KeepAlive(this);
        }
    }

    partial class ProfileCollectionBase
    {
        /// <summary>
        /// Stores the native profile collection for GetCurrent and Release.
        /// </summary>
        internal unsafe ProfileCollectionBase(global::Bentley.Cif.SDK.NativeProfileCollection* col)
        {
            m_col = (Bentley.Cif.SDK.NativeProfileCollection*)col;
        }

        /// <summary>
        /// Returns the profile at the current position, built by the engine from m_col.
        /// </summary>
        internal unsafe global::Bentley.RalmeNo.GeometryModel.SDK.Profile GetCurrent()
        {
            global::Bentley.RalmeNo.GeometryModel.SDK.Profile r = Module1.ProfileCollectionBase_GetCurrent(m_col);
            GC.KeepAlive(this);
            return r;
        }

        /// <summary>
        /// Releases the profile collection once and clears the pointer.
        /// </summary>
        private unsafe void Release()
        {
            Bentley.Cif.SDK.NativeProfileCollection* p = m_col;
            if (p != null)
            {
                Module1.ProfileCollectionBase_Release(p);
                m_col = null;
            }
            GC.KeepAlive(this);
        }
    }

    partial class ProfileNamedBoundaryEnumerator
    {
        /// <summary>
        /// cmq frees the pointer of type cs through the profile named boundary release native, at
        /// most once.
        /// </summary>
        private unsafe void cmq()
        {
            Bentley.Cif.SDK.cs* p = m_col;
            if (p != null)
            {
                Module1.ProfileNamedBoundaryEnumerator_Release(p);
                m_col = null;
            }
            GC.KeepAlive(this);
        }
    }

    partial class ProfilePointAdaptorBase
    {
        /// <summary>
        /// Frees the native profile point collection and clears m_col afterwards.
        /// </summary>
        private unsafe void ReleaseNative()
        {
            Bentley.Cif.SDK.ProfilePointCollection* p = m_col;
            if (p != null)
            {
                Module1.ProfilePointAdaptorBase_Release(p);
                m_col = null;
            }
            GC.KeepAlive(this);
        }
    }

    partial class RoleCollectionBase
    {
        /// <summary>
        /// Releases the native role collection once; the null test makes repeated calls harmless.
        /// </summary>
        private unsafe void DeleteNativeCollection()
        {
            Bentley.Cif.SDK.RoleNativeCollection* p = m_col;
            if (p != null)
            {
                Module1.RoleCollectionBase_Release(p);
                m_col = null;
            }
            GC.KeepAlive(this);
        }
    }

    partial class RoleSetOverridesCollectionBase
    {
        /// <summary>
        /// Stores the native role set overrides collection.
        /// </summary>
        internal unsafe RoleSetOverridesCollectionBase(global::Bentley.Cif.SDK.RoleSetOverridesNativeCollection* col)
        {
            m_col = (Bentley.Cif.SDK.RoleSetOverridesNativeCollection*)col;
        }

        /// <summary>
        /// Frees the role set overrides collection at most once.
        /// </summary>
        private unsafe void DeleteNativeCollection()
        {
            Bentley.Cif.SDK.RoleSetOverridesNativeCollection* p = m_col;
            if (p != null)
            {
                Module1.RoleSetOverridesCollectionBase_Release(p);
                m_col = null;
            }
            GC.KeepAlive(this);
        }

        /// <summary>
        /// Returns the role set overrides at the current position, while m_col is held.
        /// </summary>
        internal unsafe global::Bentley.RalmeNo.GeometryModel.SDK.RoleSetOverrides GetCurrent()
        {
            global::Bentley.RalmeNo.GeometryModel.SDK.RoleSetOverrides r = Module1.RoleSetOverridesCollectionBase_GetCurrent(m_col);
            GC.KeepAlive(this);
            return r;
        }
    }

    partial class ScalableMeshSurfaceAdaptorBase
    {
        /// <summary>
        /// Stores the native scalable mesh surface collection.
        /// </summary>
        internal unsafe ScalableMeshSurfaceAdaptorBase(global::Bentley.Cif.SDK.ScalableMeshSurfaceCollection* col)
        {
            m_col = (Bentley.Cif.SDK.ScalableMeshSurfaceCollection*)col;
        }

        /// <summary>
        /// Returns the scalable mesh surface at the current position from the engine.
        /// </summary>
        internal unsafe global::Bentley.RalmeNo.GeometryModel.SDK.ScalableMeshSurface GetCurrent()
        {
            global::Bentley.RalmeNo.GeometryModel.SDK.ScalableMeshSurface r = Module1.ScalableMeshSurfaceAdaptorBase_GetCurrent(m_col);
            GC.KeepAlive(this);
            return r;
        }

        /// <summary>
        /// Releases the scalable mesh surface collection once and clears the field.
        /// </summary>
        private unsafe void ReleaseNative()
        {
            Bentley.Cif.SDK.ScalableMeshSurfaceCollection* p = m_col;
            if (p != null)
            {
                Module1.ScalableMeshSurfaceAdaptorBase_Release(p);
                m_col = null;
            }
            GC.KeepAlive(this);
        }
    }

    partial class SecondaryAlignmentEnumeratorBase
    {
        /// <summary>
        /// Stores the pointer of type kk that secondary alignments are walked from.
        /// </summary>
        internal unsafe SecondaryAlignmentEnumeratorBase(global::Bentley.Cif.SDK.kk* col)
        {
            m_col = (Bentley.Cif.SDK.kk*)col;
        }

        /// <summary>
        /// Returns the secondary alignment at the current position; valid before ReleaseCollection.
        /// </summary>
        internal unsafe global::Bentley.RalmeNo.GeometryModel.SDK.SecondaryAlignment GetCurrent()
        {
            global::Bentley.RalmeNo.GeometryModel.SDK.SecondaryAlignment r = Module1.SecondaryAlignmentEnumeratorBase_GetCurrent(m_col);
            GC.KeepAlive(this);
            return r;
        }

        /// <summary>
        /// Frees the kk pointer once.
        /// </summary>
        private unsafe void ReleaseCollection()
        {
            Bentley.Cif.SDK.kk* p = m_col;
            if (p != null)
            {
                Module1.SecondaryAlignmentEnumeratorBase_Release(p);
                m_col = null;
            }
            GC.KeepAlive(this);
        }
    }

    partial class SightVisibilitySectionCollectionBase
    {
        /// <summary>
        /// Stores the native sight visibility section collection.
        /// </summary>
        internal unsafe SightVisibilitySectionCollectionBase(global::Bentley.Cif.SDK.NativeSightVisibilitySectionCollection* col)
        {
            m_col = (Bentley.Cif.SDK.NativeSightVisibilitySectionCollection*)col;
        }

        /// <summary>
        /// Returns the sight visibility section at the current position, as built by the engine.
        /// </summary>
        internal unsafe global::Bentley.RalmeNo.GeometryModel.SDK.SightVisibilitySection GetCurrent()
        {
            global::Bentley.RalmeNo.GeometryModel.SDK.SightVisibilitySection r = Module1.SightVisibilitySectionCollectionBase_GetCurrent(m_col);
            GC.KeepAlive(this);
            return r;
        }

        /// <summary>
        /// Releases the sight visibility section collection and clears m_col.
        /// </summary>
        private unsafe void Release()
        {
            Bentley.Cif.SDK.NativeSightVisibilitySectionCollection* p = m_col;
            if (p != null)
            {
                Module1.SightVisibilitySectionCollectionBase_Release(p);
                m_col = null;
            }
            GC.KeepAlive(this);
        }
    }

    partial class SpeedColumnCollectionCursor
    {
        /// <summary>
        /// Stores the native speed column collection for this cursor.
        /// </summary>
        internal unsafe SpeedColumnCollectionCursor(global::Bentley.Cif.SDK.SpeedColumnCollection* col)
        {
            m_col = (Bentley.Cif.SDK.SpeedColumnCollection*)col;
        }

        /// <summary>
        /// Returns the speed column at the cursor's position while m_col is held.
        /// </summary>
        internal unsafe global::Bentley.RalmeNo.GeometryModel.SDK.SpeedColumn GetCurrent()
        {
            global::Bentley.RalmeNo.GeometryModel.SDK.SpeedColumn r = Module1.SpeedColumnCollectionCursor_GetCurrent(m_col);
            GC.KeepAlive(this);
            return r;
        }

        /// <summary>
        /// Frees the speed column collection at most once.
        /// </summary>
        private unsafe void ReleaseCollection()
        {
            Bentley.Cif.SDK.SpeedColumnCollection* p = m_col;
            if (p != null)
            {
                Module1.SpeedColumnCollectionCursor_Release(p);
                m_col = null;
            }
            GC.KeepAlive(this);
        }
    }

    partial class SpeedLimitCollectionCursor
    {
        /// <summary>
        /// Stores the native speed limit collection.
        /// </summary>
        internal unsafe SpeedLimitCollectionCursor(global::Bentley.Cif.SDK.SpeedLimitCollection* col)
        {
            m_col = (Bentley.Cif.SDK.SpeedLimitCollection*)col;
        }

        /// <summary>
        /// Returns the speed limit at the current position from the engine.
        /// </summary>
        internal unsafe global::Bentley.RalmeNo.GeometryModel.SDK.SpeedLimit GetCurrent()
        {
            global::Bentley.RalmeNo.GeometryModel.SDK.SpeedLimit r = Module1.SpeedLimitCollectionCursor_GetCurrent(m_col);
            GC.KeepAlive(this);
            return r;
        }

        /// <summary>
        /// Releases the speed limit collection once and clears the field.
        /// </summary>
        private unsafe void ReleaseCollection()
        {
            Bentley.Cif.SDK.SpeedLimitCollection* p = m_col;
            if (p != null)
            {
                Module1.SpeedLimitCollectionCursor_Release(p);
                m_col = null;
            }
            GC.KeepAlive(this);
        }
    }

    partial class SpeedSectionCollectionCursor
    {
        /// <summary>
        /// Stores the native speed section collection.
        /// </summary>
        internal unsafe SpeedSectionCollectionCursor(global::Bentley.Cif.SDK.SpeedSectionCollection* col)
        {
            m_col = (Bentley.Cif.SDK.SpeedSectionCollection*)col;
        }

        /// <summary>
        /// Returns the speed section at the current position; call it before ReleaseCollection.
        /// </summary>
        internal unsafe global::Bentley.RalmeNo.GeometryModel.SDK.SpeedSection GetCurrent()
        {
            global::Bentley.RalmeNo.GeometryModel.SDK.SpeedSection r = Module1.SpeedSectionCollectionCursor_GetCurrent(m_col);
            GC.KeepAlive(this);
            return r;
        }

        /// <summary>
        /// Frees the speed section collection; repeated calls skip the native release.
        /// </summary>
        private unsafe void ReleaseCollection()
        {
            Bentley.Cif.SDK.SpeedSectionCollection* p = m_col;
            if (p != null)
            {
                Module1.SpeedSectionCollectionCursor_Release(p);
                m_col = null;
            }
            GC.KeepAlive(this);
        }
    }

    partial class StationEquationCollectionBase
    {
        /// <summary>
        /// Stores the native station equation collection, named here from the root namespace.
        /// </summary>
        internal unsafe StationEquationCollectionBase(global::Bentley.Cif.SDK.NativeStationEquationCollection* col)
        {
            m_col = (global::Bentley.Cif.SDK.NativeStationEquationCollection*)col;
        }

        /// <summary>
        /// cma releases the station equation collection once and clears m_col.
        /// </summary>
        private unsafe void cma()
        {
            global::Bentley.Cif.SDK.NativeStationEquationCollection* p = m_col;
            if (p != null)
            {
                Module1.StationEquationCollectionBase_Release(p);
                m_col = null;
            }
            GC.KeepAlive(this);
        }

        /// <summary>
        /// Returns the station equation at the current position; valid until cma has run.
        /// </summary>
        internal unsafe global::Bentley.RalmeNo.GeometryModel.SDK.StationEquation GetCurrent()
        {
            global::Bentley.RalmeNo.GeometryModel.SDK.StationEquation r = Module1.StationEquationCollectionBase_GetCurrent(m_col);
            GC.KeepAlive(this);
            return r;
        }
    }

    partial class SuperElevationCollectionWrapper
    {
        /// <summary>
        /// Stores the native superelevation adaptor.
        /// </summary>
        internal unsafe SuperElevationCollectionWrapper(global::Bentley.Cif.SDK.SuperElevationAdaptor* col)
        {
            m_col = (Bentley.Cif.SDK.SuperElevationAdaptor*)col;
        }

        /// <summary>
        /// Returns the superelevation at the adaptor's current position.
        /// </summary>
        internal unsafe global::Bentley.RalmeNo.GeometryModel.SDK.SuperElevation GetCurrent()
        {
            global::Bentley.RalmeNo.GeometryModel.SDK.SuperElevation r = Module1.SuperElevationCollectionWrapper_GetCurrent(m_col);
            GC.KeepAlive(this);
            return r;
        }

        /// <summary>
        /// Releases the superelevation adaptor at most once.
        /// </summary>
        private unsafe void ReleaseCollection()
        {
            Bentley.Cif.SDK.SuperElevationAdaptor* p = m_col;
            if (p != null)
            {
                Module1.SuperElevationCollectionWrapper_Release(p);
                m_col = null;
            }
            GC.KeepAlive(this);
        }
    }

    partial class SuperElevationSectionCollectionWrapper
    {
        /// <summary>
        /// Stores the native superelevation section adaptor.
        /// </summary>
        internal unsafe SuperElevationSectionCollectionWrapper(global::Bentley.Cif.SDK.SuperElevationSectionAdaptor* col)
        {
            m_col = (Bentley.Cif.SDK.SuperElevationSectionAdaptor*)col;
        }

        /// <summary>
        /// Returns the superelevation section at the current position while m_col is held.
        /// </summary>
        internal unsafe global::Bentley.RalmeNo.GeometryModel.SDK.SuperElevationSection GetCurrent()
        {
            global::Bentley.RalmeNo.GeometryModel.SDK.SuperElevationSection r = Module1.SuperElevationSectionCollectionWrapper_GetCurrent(m_col);
            GC.KeepAlive(this);
            return r;
        }

        /// <summary>
        /// Frees the superelevation section adaptor and clears the pointer.
        /// </summary>
        private unsafe void ReleaseCollection()
        {
            Bentley.Cif.SDK.SuperElevationSectionAdaptor* p = m_col;
            if (p != null)
            {
                Module1.SuperElevationSectionCollectionWrapper_Release(p);
                m_col = null;
            }
            GC.KeepAlive(this);
        }
    }

    partial class SuperElevationTransitionCollectionWrapper
    {
        /// <summary>
        /// Stores the native superelevation transition adaptor.
        /// </summary>
        internal unsafe SuperElevationTransitionCollectionWrapper(global::Bentley.Cif.SDK.SuperElevationTransitionAdaptor* col)
        {
            m_col = (Bentley.Cif.SDK.SuperElevationTransitionAdaptor*)col;
        }

        /// <summary>
        /// Returns the superelevation transition at the current position, as built by the engine.
        /// </summary>
        internal unsafe global::Bentley.RalmeNo.GeometryModel.SDK.SuperElevationTransition GetCurrent()
        {
            global::Bentley.RalmeNo.GeometryModel.SDK.SuperElevationTransition r = Module1.SuperElevationTransitionCollectionWrapper_GetCurrent(m_col);
            GC.KeepAlive(this);
            return r;
        }

        /// <summary>
        /// Releases the transition adaptor once; a null field means there is nothing to free.
        /// </summary>
        private unsafe void ReleaseCollection()
        {
            Bentley.Cif.SDK.SuperElevationTransitionAdaptor* p = m_col;
            if (p != null)
            {
                Module1.SuperElevationTransitionCollectionWrapper_Release(p);
                m_col = null;
            }
            GC.KeepAlive(this);
        }
    }

    partial class SurfaceEntityAdaptorBase
    {
        /// <summary>
        /// Frees the native surface entity collection and clears m_col so it is released only once.
        /// </summary>
        private unsafe void ReleaseNative()
        {
            Bentley.Cif.SDK.SurfaceEntityCollection* p = m_col;
            if (p != null)
            {
                Module1.SurfaceEntityAdaptorBase_Release(p);
                m_col = null;
            }
            GC.KeepAlive(this);
        }
    }

    partial class TerrainSurfaceAdaptorBase
    {
        /// <summary>
        /// Stores the native terrain surface collection.
        /// </summary>
        internal unsafe TerrainSurfaceAdaptorBase(global::Bentley.Cif.SDK.TerrainSurfaceCollection* col)
        {
            m_col = (Bentley.Cif.SDK.TerrainSurfaceCollection*)col;
        }

        /// <summary>
        /// Returns the terrain surface at the current position; call it before ReleaseNative.
        /// </summary>
        internal unsafe global::Bentley.RalmeNo.GeometryModel.SDK.TerrainSurface GetCurrent()
        {
            global::Bentley.RalmeNo.GeometryModel.SDK.TerrainSurface r = Module1.TerrainSurfaceAdaptorBase_GetCurrent(m_col);
            GC.KeepAlive(this);
            return r;
        }

        /// <summary>
        /// Releases the terrain surface collection at most once.
        /// </summary>
        private unsafe void ReleaseNative()
        {
            Bentley.Cif.SDK.TerrainSurfaceCollection* p = m_col;
            if (p != null)
            {
                Module1.TerrainSurfaceAdaptorBase_Release(p);
                m_col = null;
            }
            GC.KeepAlive(this);
        }
    }

    partial class TransitionEnumeratorBase
    {
        /// <summary>
        /// Stores the pointer of type kl that transitions are walked from.
        /// </summary>
        internal unsafe TransitionEnumeratorBase(global::Bentley.Cif.SDK.kl* col)
        {
            m_col = (Bentley.Cif.SDK.kl*)col;
        }

        /// <summary>
        /// Returns the transition at the current position from the engine while the kl pointer is
        /// held.
        /// </summary>
        internal unsafe global::Bentley.RalmeNo.GeometryModel.SDK.Transition GetCurrent()
        {
            global::Bentley.RalmeNo.GeometryModel.SDK.Transition r = Module1.TransitionEnumeratorBase_GetCurrent(m_col);
            GC.KeepAlive(this);
            return r;
        }

        /// <summary>
        /// Frees the kl pointer once and clears it.
        /// </summary>
        private unsafe void ReleaseCollection()
        {
            Bentley.Cif.SDK.kl* p = m_col;
            if (p != null)
            {
                Module1.TransitionEnumeratorBase_Release(p);
                m_col = null;
            }
            GC.KeepAlive(this);
        }
    }

    partial class XSectionNamedBoundaryEnumerator
    {
        /// <summary>
        /// cmp frees the pointer of type cr through the cross section named boundary release
        /// native, once per pointer.
        /// </summary>
        private unsafe void cmp()
        {
            Bentley.Cif.SDK.cr* p = m_col;
            if (p != null)
            {
                Module1.XSectionNamedBoundaryEnumerator_Release(p);
                m_col = null;
            }
            // Keeps the enumerator reachable until that last release has returned.
            GC.KeepAlive(this);
        }
    }

}
