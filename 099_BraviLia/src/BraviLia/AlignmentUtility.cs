/*
 * Finds alignments in the active model and its attachments, and tracks one of them as the current
 * alignment in the shared m_al. Each lookup searches the active model reference first and then
 * every attachment whose file is present. It opens a ConsensusConnection for each and disposes of
 * it before moving on. An alignment outside the active file and model is named as
 * file:model:logical:name, and search text that contains a colon is compared against that
 * qualified form. SetCurrentAlignmentElements reads m_al, so a lookup must set it first.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Bentley.RalmeNo.GeometryModel.SDK;
using Bentley.RalmeNo.GeometryModel.SDK.Edit;
using Bentley.RalmeNo.SDK;
using Bentley.RalmeNo.SDK.Edit;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;
using Bentley.Interop.MicroStationDGN;
using Bentley.MstnPlatformNET;
using Common;
using static BraviLia.PeltelinSigns;
using static BraviLia.MainAssembly;
using Element = Bentley.DgnPlatformNET.Elements.Element;

namespace BraviLia
{
    public static class AlignmentUtility
    {
        /// <summary>
        /// Builds the alignment from the element's parent when it has one, so a sub-element of a
        /// complex alignment resolves to the whole alignment. Null input, or no match anywhere,
        /// gives null.
        /// </summary>
        public static Alignment CreateFromElement(Element element)
        {
            if (element == null)
            {
                return null;
            }

            using (ConsensusConnection cc = new ConsensusConnection(Session.Instance.GetActiveDgnModelRef()))
            {
                Alignment alignment = element.ParentElement == null
                    ? Alignment.CreateFromElement(cc, element)
                    : Alignment.CreateFromElement(cc, element.ParentElement);

                if (null != alignment)
                    return alignment;
            }

            // Attachments are reached only when the active model yields nothing; they are tried in
            // order, and the first match wins.
            List<DgnAttachment> attachments = DesignModelUtility.GetFilteredDgnAttachmentsFromActiveDgnModel(DgnAttachmentFilter);

            foreach (var attachment in attachments)
            {
                using (ConsensusConnection cc = new ConsensusConnection(attachment))
                {
                    Alignment alignment = element.ParentElement == null
                        ? Alignment.CreateFromElement(cc, element)
                        : Alignment.CreateFromElement(cc, element.ParentElement);

                    if (null != alignment)
                        return alignment;
                }
            }

            return null;
        }

        /// <summary>
        /// Drops attachments whose file is missing, so no connection is opened on an absent file.
        /// </summary>
        public static bool DgnAttachmentFilter(DgnAttachment attachment)
        {
            return (!attachment.IsMissingFile);
        }

        public static bool SetCurrentAlignmentFromName(string name)
        {
            using (ConsensusConnection cc = new ConsensusConnection(Session.Instance.GetActiveDgnModelRef()))
            {
                // In the active model an exact name wins. Otherwise this is a case-sensitive
                // substring match on the plain name, so the first alignment whose name contains
                // the text wins.
                foreach (var model in cc.GetAllGeometricModels())
                {
                    foreach (var alignment in model.Alignments)
                    {
                        if (alignment.Name == name)
                        {
                            m_al = alignment;
                            return true;
                        }
                    }
                }
                foreach (var model in cc.GetAllGeometricModels())
                {
                    foreach (var alignment in model.Alignments)
                    {
                        if (alignment.Name.Contains(name))
                        {
                            m_al = alignment;
                            return true;
                        }
                    }
                }
            }

            // In attachments the match is a case-insensitive substring. With a colon in the text,
            // the qualified name is searched, so "design:ref1" matches "road.dgn:Design:Ref1:CL1".
            List<DgnAttachment> attachments = DesignModelUtility.GetFilteredDgnAttachmentsFromActiveDgnModel(DgnAttachmentFilter);

            foreach (var attachment in attachments)
            {
                using (ConsensusConnection cc = new ConsensusConnection(attachment))
                {
                    foreach (var model in cc.GetAllGeometricModels())
                    {
                        foreach (var alignment in model.Alignments)
                        {
                            string alname = name.Contains(":") ? GetAlignmentName(alignment) : alignment.Name;

                            if (alname.ToLower().Contains(name.ToLower()))
                            {
                                m_al = alignment;
                                return true;
                            }
                        }
                    }
                }

            }

            // When nothing matches, m_al keeps whatever alignment it held before.
            return false;
        }



        public static bool CurrentAlignmentDefined
        {
            get
            {
                return (null != m_al);
            }
        }

        public static string CurrentAlignmentName
        {
            get
            {
                return GetAlignmentName(m_al);
            }
        }

        /// <summary>
        /// Returns the plain name when the alignment's file, model and default logical name equal
        /// the active ones, and file:model:logical:name otherwise. A null alignment gives an empty
        /// string. If any lookup throws, the exception is logged and the plain name is returned.
        /// </summary>
        public static string GetAlignmentName(Alignment alignment)
        {
            try
            {
                if (alignment == null)
                    return string.Empty;

                var theModel = alignment.DgnModel;

                string mName = theModel.GetModelInfo().Name;
                string dLogName = theModel.GetModelInfo().DefaultRefLogical;
                string filename = theModel.GetDgnFile().GetFileName();
                // The path is dropped so the value can be compared with the active design file's
                // name.
                filename = System.IO.Path.GetFileName(filename);
                string mAlignName = alignment.Name;

                string curDgnName = SignsApp.microstation.ActiveDesignFile.Name;
                string curMName = SignsApp.microstation.ActiveModelReference.Name;
                string curDLogName = SignsApp.microstation.ActiveModelReference.DefaultLogicalName;

                if (mName == curMName && dLogName == curDLogName && filename == curDgnName)
                {
                    return mAlignName;
                }
                else
                {
                    return $"{filename}:{mName}:{dLogName}:{mAlignName}";
                }
            }
            catch (Exception ex)
            {
                LogUtility.LogEx(ex);
            }

            return alignment.Name;
        }

        /// <summary>
        /// Returns null when nothing matches. Unlike SetCurrentAlignmentFromName, this does not
        /// change m_al.
        /// </summary>
        public static Alignment FindAlignmentByName(string name)
        {

            // A plain name is searched first in the active geometric model, exactly and then by
            // substring, then in the attachments. A qualified name skips straight to the
            // attachments.
            if (false == name.Contains(":"))
            {
                var geomodel = ConsensusConnectionEdit.GetActive().GetActiveGeometricModel();

                if (geomodel != null)
                {
                    foreach (var alignment in geomodel.Alignments)
                    {
                        if (alignment.Name == name)
                        {
                            return alignment;
                        }
                    }
                    foreach (var alignment in geomodel.Alignments)
                    {
                        if (alignment.Name.Contains(name))
                        {
                            return alignment;
                        }
                    }
                }
            }

            List<DgnAttachment> attachments = DesignModelUtility.GetFilteredDgnAttachmentsFromActiveDgnModel(DgnAttachmentFilter);

            foreach (var attachment in attachments)
            {
                using (ConsensusConnection cc = new ConsensusConnection(attachment))
                {
                    foreach (var model in cc.GetAllGeometricModels())
                    {
                        foreach (var alignment in model.Alignments)
                        {
                            string alname = name.Contains(":") ? GetAlignmentName(alignment) : alignment.Name;

                            // Attachments need an exact match, not a substring: a plain name is
                            // compared with alignment.Name and a qualified name with
                            // GetAlignmentName.
                            if (name == alname)
                            {
                                return alignment;
                            }
                        }
                    }
                }

            }

            return null;
        }

        /// <summary>
        /// Only attachments are searched, and each is compared by its GetAlignmentName form, so an
        /// alignment that sits only in the active model is not found here.
        /// </summary>
        public static bool AlignmentExists(string name)
        {
            List<DgnAttachment> attachments = DesignModelUtility.GetFilteredDgnAttachmentsFromActiveDgnModel(DgnAttachmentFilter);

            foreach (var attachment in attachments)
            {
                using (ConsensusConnection cc = new ConsensusConnection(attachment))
                {
                    foreach (var model in cc.GetAllGeometricModels())
                    {
                        foreach (var alignment in model.Alignments)
                        {
                            string alname = GetAlignmentName(alignment);

                            if (name == alname)
                            {
                                return true;
                            }

                        }
                    }
                }

            }

            return false;
        }



        /// <summary>
        /// Accepts an alignment only when its feature name is one of the feature definitions listed
        /// under "Alignment" for the active edit connection.
        /// </summary>
        public static bool ValidAlignmentHardToPass(Alignment alignment)
        {
            List<string> features = new List<string>();

            var cce = ConsensusConnectionEdit.GetActive();
            var fdm = FeatureDefinitionManager.Instance;
            features.AddRange(fdm.GetFeatureDefinitions(cce, "Alignment"));
            features.Sort();

            return features.Contains(alignment.FeatureName);

        }

        public static bool ValidAlignment(Alignment alignment)
        {
            // Case-insensitive test against the two feature names; the backslash is escaped in the
            // literal.
            if (alignment.FeatureName.ToLower() == "alignment\\baseline" || alignment.FeatureName.ToLower() == "alignment\\centerline")
                return true;

            return false;
        }

        public static void SetAlignmentNames(MainAssembly mainassembly)
        {
            // The list is rebuilt from scratch, and a blank entry is always first.
            mainassembly.Alignment.Items.Clear();
            mainassembly.Alignment.Items.Add("");

            // A failure while reading feature definitions is logged, and the list is still filled.
            try
            {

                List<string> features = new List<string>();
                var cce = ConsensusConnectionEdit.GetActive();
                var fdm = FeatureDefinitionManager.Instance;

                var fnames = fdm.GetFeatureDefinitions(cce, "Alignment");

                if (fnames.Count() > 0)
                {
                    features.AddRange(fnames);
                    features.Sort();
                }

            }
            catch ( Exception ex)
            {
                LogUtility.LogEx( ex );
            }

            using (ConsensusConnection cc = new ConsensusConnection(Session.Instance.GetActiveDgnModelRef()))
            {
                foreach (var model in cc.GetAllGeometricModels())
                {
                    foreach (var alignment in model.Alignments)
                    {
                        // Duplicates are checked by plain name, so an alignment name found in
                        // several models or attachments is listed once.
                        if (false == mainassembly.Alignment.Items.Contains(alignment.Name))
                        {

                            if (alignment.FeatureName.ToLower() == "alignment\\baseline" || alignment.FeatureName.ToLower() == "alignment\\centerline")
                                mainassembly.Alignment.Items.Add(alignment.Name);
                        }
                    }
                }
            }

            List<DgnAttachment> attachments = DesignModelUtility.GetFilteredDgnAttachmentsFromActiveDgnModel(DgnAttachmentFilter);

            foreach (var attachment in attachments)
            {
                using (ConsensusConnection cc = new ConsensusConnection(attachment))
                {
                    foreach (var model in cc.GetAllGeometricModels())
                    {
                        foreach (var alignment in model.Alignments)
                        {
                            if (false == mainassembly.Alignment.Items.Contains(alignment.Name))
                            {
                                LogUtility.LogDebug("FeatureName = " +  alignment.FeatureName);
                                if (alignment.FeatureName.ToLower() == "alignment\\baseline" || alignment.FeatureName.ToLower() == "alignment\\centerline")
                                    mainassembly.Alignment.Items.Add(alignment.Name);
                            }
                        }
                    }
                }

            }

        }

        /// <summary>
        /// Rebuilds the alignment selection from m_al's element. A complex element contributes each
        /// chainable sub-element in order, and a single chainable element contributes itself. The
        /// selection is left unchanged when m_al is null, the element is not found, or no chainable
        /// piece exists.
        /// </summary>
        public static void SetCurrentAlignmentElements()
        {
            if (null == m_al)
                return;

            Bentley.Interop.MicroStationDGN.Element alElement = ElementUtility.GetElementByID64((long)m_al.Element.ElementId);

            if (alElement == null)
                return;

            var tempalignmentelements = new List<ChainableElement>();

            if (alElement.IsComplexElement())
            {
                Bentley.Interop.MicroStationDGN.ElementEnumerator eEnum = alElement.AsComplexElement().GetSubElements();
                eEnum.Reset();

                while (eEnum.MoveNext())
                {
                    if (eEnum.Current.IsChainableElement())
                    {
                        Bentley.Interop.MicroStationDGN.Element el1 = (Bentley.Interop.MicroStationDGN.Element)eEnum.Current;
                        tempalignmentelements.Add(el1.AsChainableElement());
                    }
                }
            }
            else if (alElement.IsChainableElement())
            {
                tempalignmentelements.Add(alElement.AsChainableElement());
            }

            if (tempalignmentelements.Count == 0)
            {
                return;
            }

            PeltelinSigns.AlignmentSelection.SetElements(tempalignmentelements, SignsApp.microstation);
        }
    }
}
