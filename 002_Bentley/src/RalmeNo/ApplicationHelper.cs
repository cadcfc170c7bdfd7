using Bentley.DgnPlatformNET;

namespace Bentley.RalmeNo
    {
    /// <summary>
    /// Static helper methods to aid in interacting with the cif DgnPlatformNET binding.
    /// </summary>
    public static class ApplicationHelper
        {
        public static DgnFileOwner OpenDGNFile (DgnHost session, string fileName, string modelName)
            {
            // The document is created for a local path and opened read-write where possible.
            DgnFileOwner fileOwner = DgnFile.Create (DgnDocument.CreateForLocalFile (fileName), DgnFileOpenMode.PreferablyReadWrite);
            if (fileOwner != null)
                {
                // A failed load is reported to the caller as a null file owner.
                if (fileOwner.DgnFile.LoadDgnFile(out _) != DgnFileStatus.Success)
                    return null;

                // The model is loaded as a side effect only; the returned model ref is not handed
                // back. An empty name falls back to the file's default model.
                if (string.IsNullOrEmpty (modelName))
                    {
                    // pass in the default model name if the user input was null or empty
                    GetModelById (fileOwner.DgnFile, fileOwner.DgnFile.DefaultModelId);
                    }
                else
                    {
                    GetModelByName (fileOwner.DgnFile, modelName);
                    }
                }
            return fileOwner;
            }

        public static DgnModelRef GetModelByName (DgnFile file, string modelName)
            {
            // Finding a model by name does not check whether the name exists; the resulting id is
            // passed straight to LoadRootModelById.
            var modelId = file.FindModelIdByName (modelName);
            var retVal = GetModelById (file, modelId);

            return retVal;
            }

        public static DgnModelRef GetModelById (DgnFile file, ModelId id)
            {
            var retVal = file.LoadRootModelById(out _, id);

            return retVal;
            }
        }
    }
