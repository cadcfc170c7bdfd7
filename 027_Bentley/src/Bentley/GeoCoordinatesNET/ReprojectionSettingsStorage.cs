namespace Bentley.GeoCoordinatesNET {
  using System;

// Where the reprojection settings are kept: the default settings in files, a model's own settings on the model.
public partial class ReprojectionSettingsECObjects {

        // The default settings for references: read from their file the first time, else a new instance.
        public Bentley.ECObjects.Instance.IECInstance GetDefaultReferenceSettingsInstance()
        {
            if (null == m_defaultRefSettingsInstance)
                m_defaultRefSettingsInstance = ReadSettings(s_ReferenceConfigVar, s_ReferenceFileName) ?? CreateSettingsInstance();

            return m_defaultRefSettingsInstance;
        }

        // The default settings for reprojection: read from their file the first time, else a new instance.
        public Bentley.ECObjects.Instance.IECInstance GetDefaultReprojectionSettingsInstance()
        {
            if (null == m_defaultReprojectionSettingsInstance)
                m_defaultReprojectionSettingsInstance = ReadSettings(s_ReprojectionConfigVar, s_ReprojectionFileName) ?? CreateSettingsInstance();

            return m_defaultReprojectionSettingsInstance;
        }

        private Bentley.ECObjects.Instance.IECInstance CreateSettingsInstance()
        {
            Bentley.ECObjects.Instance.IECInstance instance = ECClass.CreateInstance();
            UpgradeInstance(instance);
            return instance;
        }

        // The settings file: the one the configuration variable names, else the default file name in the user's
        // application data folder. Null when reading a file that is not there.
        public System.IO.Stream OpenSettingsStream(string configVarName, string defaultFileName, bool forWrite)
        {
            string fileName = Bentley.DgnPlatformNET.ConfigurationManager.GetVariable(configVarName);
            if (string.IsNullOrEmpty(fileName))
                fileName = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), defaultFileName);

            if (forWrite)
            {
                string folder = System.IO.Path.GetDirectoryName(System.IO.Path.GetFullPath(fileName));
                System.IO.Directory.CreateDirectory(folder);
                return System.IO.File.Create(fileName);
            }

            if (!System.IO.File.Exists(fileName))
                return null;

            return System.IO.File.OpenRead(fileName);
        }

        // The settings stored on the model; null when it has none.
        public unsafe Bentley.ECObjects.Instance.IECInstance GetReprojectionSettingsInstance(Bentley.DgnPlatform.DgnModelRef* modelRef)
        {
            ECXATraverseArg arg = new ECXATraverseArg();
            _ = Schema;
            global::Module1.TraverseECXAttributes(modelRef, FindECXAttribute, arg);
            return arg.m_foundInstance;
        }

        // Stores the settings on the attachment unless it already has the same ones; 0 on success.
        public unsafe int PutSettingsOnAttachment(Bentley.DgnPlatform.DgnModelRef* modelRef, Bentley.ECObjects.Instance.IECInstance settings)
        {
            if (null == settings)
                return -1;

            if (!HasDifferences(modelRef, settings))
                return 0;

            return global::Module1.WriteECXAttribute(modelRef, settings);
        }

        // Shows the settings of the first reference (or the defaults) in the settings dialog; on OK they become the
        // default reference settings and are put on every reference of the list. 0 when done, 1 when cancelled.
        public unsafe int EditRefReprojectionSettings(Bentley.DgnPlatform.DgnModelRefList* modelRefList)
        {
            int count = global::Module1.GetModelRefListCount(modelRefList);
            Bentley.ECObjects.Instance.IECInstance settings = null;
            if (count > 0)
                settings = GetReprojectionSettingsInstance(global::Module1.GetModelRefListItem(modelRefList, 0));

            Bentley.ECObjects.Instance.IECInstance edited = CreateSettingsInstance();
            Bentley.ECObjects.Instance.IECInstance source = settings ?? GetDefaultReferenceSettingsInstance();
            foreach (Bentley.ECObjects.Schema.IECProperty property in ECClass)
            {
                Bentley.ECObjects.Instance.IECPropertyValue value = source.GetPropertyValue(property.Name);
                if (null != value && !value.IsNull)
                    edited[property.Name].NativeValue = value.NativeValue;
            }

            Bentley.ECObjects.Instance.ECInstanceList list = new Bentley.ECObjects.Instance.ECInstanceList();
            list.Add(edited);
            Bentley.ECObjects.Instance.ECInstanceListSet listSet = new Bentley.ECObjects.Instance.ECInstanceListSet();
            listSet.Add(list);

            using (ReprojectionSettingsForm form = new ReprojectionSettingsForm(listSet, "ReprojectionSettings"))
            {
                if (System.Windows.Forms.DialogResult.OK != form.ShowSettingsDialog())
                    return 1;
            }

            SetDefaultReferenceSettingsInstance(edited, true);
            for (int i = 0; i < count; i++)
                PutSettingsOnAttachment(global::Module1.GetModelRefListItem(modelRefList, i), edited);

            return 0;
        }
    }
}
