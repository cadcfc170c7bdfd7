/*
 * Syncs from a source entity, given target and library object trackers, a target model and a
 * callback that takes named entities.
 */
using System;
using Bentley.RalmeNo.CadSystem;
using Bentley.RalmeNo.Objects;
namespace Bentley.RalmeNo.Model
{
    public interface ISyncronizable
    {
        void SyncFrom(IObjectTracker targetObjectSpace, DataSetModel targetModel, IObjectTracker libraryObjectSpace, Entity sourceEntity,Action<INamedEntity> presentationSync );
    }
}
