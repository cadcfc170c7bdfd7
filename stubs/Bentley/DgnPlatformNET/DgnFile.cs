// Stand-in for the host's design file (Bentley.DgnPlatformNET.DgnFile), a view of the stand-in's DesignData. A file made
// with Create for a document is read by LoadDgnFile and, when its full-save flag is set, written back by Release.
using Bentley.Host;

namespace Bentley.DgnPlatformNET
{
    public class DgnFile
    {
        private readonly DgnDocument document;
        private readonly DgnFileOpenMode mode;
        private bool fullSave;

        internal DgnFile(DesignData data)
        {
            Data = data;
        }

        private DgnFile(DgnDocument document, DgnFileOpenMode mode)
        {
            this.document = document;
            this.mode = mode;
        }

        internal DesignData Data { get; private set; }

        /// <summary>A file for the document, not yet read (LoadDgnFile reads it).</summary>
        public static DgnFileOwner Create(DgnDocument document, DgnFileOpenMode openMode)
        {
            return new DgnFileOwner(new DgnFile(document, openMode));
        }

        public DgnFileStatus LoadDgnFile(out StatusInt openForWriteStatus)
        {
            try
            {
                Data = DesignFileFormat.Load(document.FileName);
                openForWriteStatus = mode == DgnFileOpenMode.ReadWrite ? StatusInt.Success : StatusInt.Error;
                return DgnFileStatus.Success;
            }
            catch (System.Exception ex) when (ex is System.IO.IOException || ex is System.IO.InvalidDataException || ex is System.UnauthorizedAccessException)
            {
                openForWriteStatus = StatusInt.Error;
                return DgnFileStatus.Error;
            }
        }

        /// <summary>The file's models, by index.</summary>
        public ModelIndexCollection GetModelIndexCollection()
        {
            return new ModelIndexCollection(Data);
        }

        /// <summary>Writes the file's changes to its file (not for a file opened read-only).</summary>
        public StatusInt ProcessChanges(DgnSaveReason reason, System.DateTime time)
        {
            string path = document != null ? document.FileName : Data?.Path;
            if (Data == null || path == null || (document != null && mode == DgnFileOpenMode.ReadOnly))
                return StatusInt.Error;
            DesignFileFormat.Save(Data, path);
            return StatusInt.Success;
        }

        public void SetFullSaveFlag()
        {
            fullSave = true;
        }

        /// <summary>Lets go of the file, writing it first when it was opened for writing with the full-save flag set.</summary>
        public void Release()
        {
            if (fullSave && (mode == DgnFileOpenMode.ReadWrite || mode == DgnFileOpenMode.PreferablyReadWrite) && Data != null)
                DesignFileFormat.Save(Data, document.FileName);
        }

        /// <summary>The first model of the file.</summary>
        public ModelId DefaultModelId
        {
            get { return new ModelId(Data != null && Data.Models.Count > 0 ? 0 : -1); }
        }

        /// <summary>The id of the model of that name (not case-sensitive); an invalid id (-1) when there is none.</summary>
        public ModelId FindModelIdByName(string name)
        {
            return new ModelId(Data == null ? -1 : Data.Models.IndexOf(Data.FindModel(name)));
        }

        /// <summary>The model with that id; null with Error when the id names no model.</summary>
        public DgnModel LoadRootModelById(out StatusInt status, ModelId id)
        {
            if (Data == null || id.Value < 0 || id.Value >= Data.Models.Count)
            {
                status = StatusInt.Error;
                return null;
            }
            status = StatusInt.Success;
            return new DgnModel(Data.Models[id.Value]);
        }

        /// <summary>The file's models, in file order.</summary>
        public System.Collections.Generic.IEnumerable<DgnModel> GetModels()
        {
            foreach (ModelData model in Data.Models)
                yield return new DgnModel(model);
        }

        public DgnModel LoadRootModelById(out StatusInt status, ModelId id, bool fillCache, bool loadAttachments, bool includeUndisplayed)
        {
            return LoadRootModelById(out status, id);
        }

        public FileLevelCache GetLevelCache()
        {
            return new FileLevelCache(Data);
        }

        public TextStyleCollection GetTextStyles()
        {
            return new TextStyleCollection(Data);
        }

        public DimensionStyleCollection GetDimensionStyles()
        {
            return new DimensionStyleCollection(Data);
        }

        public SharedCellDefinitionCollection GetNamedSharedCellDefinitions()
        {
            return new SharedCellDefinitionCollection(Data);
        }

        /// <summary>A new model of this file with the seed model's units and a copy of its elements (null when the name is in use).</summary>
        public DgnModel CreateNewModel(out DgnModelStatus status, string name, DgnModelType type, bool is3D, DgnModel seedModel)
        {
            if (Data.FindModel(name) != null)
            {
                status = DgnModelStatus.DuplicateModelName;
                return null;
            }
            ModelData model = Data.AddModel(name);
            model.Type = type.ToString();
            model.Is3D = is3D;
            if (seedModel != null)
                model.CopyFrom(seedModel.Data);
            status = DgnModelStatus.Success;
            return new DgnModel(model);
        }

        /// <summary>Whether the file was opened read-only (a file the host has open for editing is not).</summary>
        public bool IsReadOnly
        {
            get { return document != null && mode == DgnFileOpenMode.ReadOnly; }
        }

        /// <summary>The document of the file (its path).</summary>
        public DgnDocument GetDocument()
        {
            return DgnDocument.CreateForLocalFile(GetFileName());
        }

        public string GetFileName()
        {
            return Data.Path;
        }
    }
}
