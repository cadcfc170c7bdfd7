/*
 * Declares DgnLib content synchronization over an object space as pre, main and post steps. The
 * main step takes a presentation callback and a predicate over named entities, and the manager
 * also exposes its DgnLib config provider.
 */
using System;
using Bentley.RalmeNo.CadSystem;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.Model
{
    public interface ISyncronizableDatasetModelManager
    {
        void SyncronizeDGNLibContent(IObjectSpace currentObjectSpace, Action<INamedEntity> presentationSync,Func<INamedEntity,bool> syncronized);

        void PreSyncronizeDGNLibContent(IObjectSpace currentObjectSpace);

        void PostSyncronizeDGNLibContent(IObjectSpace currentObjectSpace);

        IDgnLibConfigProvider DgnLibConfigProvider { get;}
    }
}
