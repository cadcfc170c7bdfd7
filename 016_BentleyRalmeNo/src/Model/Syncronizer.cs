 #if CIVIL
namespace Bentley.RalmeNo.Model
{
	using System;
    using Bentley.RalmeNo.Objects;


    public class Syncronizer<T> where T: NamedEntity
	{
        public void Syncronize(DataSetModel currentModel, NamedEntitySet targetCollection, NamedEntitySet sourceCollection, IObjectSpace targetObjectSpace, IObjectSpace sourceObjectSpace, Action<INamedEntity> presentationSync, Func<INamedEntity, bool> syncronized)
        {
            if (sourceCollection == null)
            {
                return;
            }
            foreach (T sourceEntity in sourceCollection)
            {
                if (sourceEntity != null && targetCollection.ExistName(sourceEntity.Name))
                {
                    INamedEntity targetEntity = targetCollection.Get(sourceEntity.Name);
                    if (targetEntity != null)
                    {
                        if (!syncronized(targetEntity))
                        {
                            if (presentationSync != null)
                                presentationSync(targetEntity);
                            ISyncronizable entity = targetEntity as ISyncronizable;
                            if (entity != null)
                            {
                                entity.SyncFrom(targetObjectSpace, currentModel, sourceObjectSpace, sourceEntity, presentationSync);
                               }
                            targetObjectSpace.PersistChanges(targetEntity);
                            targetObjectSpace.PersistChanges(currentModel);
                        }
                    }
                }
            }
		}
	}
}
#endif
