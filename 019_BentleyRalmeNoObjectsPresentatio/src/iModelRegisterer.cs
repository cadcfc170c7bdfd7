/*
 * Supplies images for EC classes to the EC image service from a shared provider.
 * RegisterImageProvider adds that provider to the service once, identified by its plugin id, and
 * then loads a map of classes to image names. The images come from the named-image manager at
 * 16×16 pixels. For each class, the same image object is stored under several monikers and a
 * custom image specification is applied to the class. GetImage answers class, instance and literal
 * requests from those stored images. CleanImages drops everything loaded.
 */
using System;
using Bentley.EC.Presentation.Image;
using System.Collections.Generic;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Standards;
using Bentley.ECObjects;
using Bentley.RalmeNo.ResourceManager;

namespace Bentley.RalmeNo.Objects.Presentation
   {
   public class iModelRegisterer
      {
      /// <summary>
      /// When no image service is available, nothing is registered and no images are loaded.
      /// </summary>
      public static void RegisterImageProvider(Dictionary<IECClass, string> imagesMonikerList)
         {
         ImageService imageService = ImageServiceFactory.GetService ();

         if (null != imageService)
            {
            if (!imageService.IsProviderRegistered (iModelCivilImageProvider.PLUGIN_ID))  // PLUGIN_ID=> "Civil_iModelImageProvider"
               {
               imageService.AddProvider (iModelCivilImageProvider.GetInstance ());
               }

            // Images are added even when the provider was already registered, so repeated calls
            // extend the existing dictionaries.
            iModelCivilImageProvider.GetInstance ().AddImages (imagesMonikerList);
            }
         }

      public static void CleanImages ()
         {
         iModelCivilImageProvider.GetInstance ().CleanImages ();
         }

      public static void AddImage (IECClass ecClass, string imageName)
         {
         iModelCivilImageProvider.GetInstance ().AddImage (ecClass, imageName);
         }

      public static void DeregisterImageProvider ()
         {
         ImageService service = ImageServiceFactory.GetService ();
         if (null != service)
            if (service.IsProviderRegistered ("civil_iModel_images"))
               {
               }
         }
      }

   /// <summary>
   /// Keeps two maps: one from each moniker to its image, and one recording which class monikers
   /// have already been handled.
   /// </summary>
   public class iModelCivilImageProvider : EC.Plugin.ImageProvider
      {
      #region Attributes

      internal const string PLUGIN_ID = "Civil_iModelImageProvider";
      internal const string PLUGIN_DISPLAY_NAME = "Civil iModel Image Provider";

      internal const int PLUGIN_MAJOR_VERSION = 4;
      internal const int PLUGIN_MINOR_VERSION = 4;

      internal static iModelCivilImageProvider s_defaultImageProviderInstance;

      private Dictionary<string, ECImage> m_imagesDict; // <moniker, image info>
      private Dictionary<string, string> m_classesDict;// <schema name and class name, moniker>
      #endregion

      /// <summary>
      /// Creates one shared provider on first use and returns it afterwards. The public constructor
      /// can still create separate instances, which do not share these dictionaries.
      /// </summary>
      public static iModelCivilImageProvider GetInstance ()
         {
         if (null == s_defaultImageProviderInstance)
            {
            s_defaultImageProviderInstance = new iModelCivilImageProvider ();
            }
         return s_defaultImageProviderInstance;
         }

      public iModelCivilImageProvider ()
         {
         }

      /// <summary>
      /// Expects AddImages to have created the dictionaries first. The class moniker is recorded
      /// before the image lookup, so a class whose image is not found is still marked handled, and
      /// later calls for that class return early.
      /// </summary>
      internal void AddImage (IECClass ecClass, string imageName)
         {
         ECImage ecImage;
         String classMoniker = ImageKey.CreateECInstanceImageMoniker (ecClass.Schema.Name, ecClass.Name);
         if (m_classesDict.ContainsKey (classMoniker))// Image1 of Class1 has been added, return.
            {
            return;
            }

         m_classesDict.Add (classMoniker, classMoniker);
         
         if (FoundImage (imageName, out ecImage))
            {
            ImageKey key = new ImageKey (classMoniker);
            ecImage.Key = key;
            // For schema S and class C, this gives "S-C", which replaces the image name set by
            // FoundImage and feeds the literal moniker below.
            ecImage.SuggestedFileName = ecClass.Schema.Name + "-" + ecClass.Name;

            // add
            string moniker = ImageKey.CreateECClassImageMoniker (ecClass, "Expanded");
            // The single image object is stored under the expanded, collapsed, instance and
            // literal monikers. An existing entry under any of them is kept.
            if (!m_imagesDict.ContainsKey (moniker))
               m_imagesDict.Add (moniker, ecImage);

            moniker = ImageKey.CreateECClassImageMoniker (ecClass, "Collapsed");
            if (!m_imagesDict.ContainsKey (moniker))
               m_imagesDict.Add (moniker, ecImage);

            moniker = ImageKey.CreateECInstanceImageMoniker (ecClass.Schema.Name, ecClass.Name);
            if (!m_imagesDict.ContainsKey (moniker))
               m_imagesDict.Add (moniker, ecImage);

            moniker = ImageKey.CreateECLiteralImageMoniker (ecImage.SuggestedFileName);
            if (!m_imagesDict.ContainsKey (moniker))
               m_imagesDict.Add (moniker, ecImage);

            // Uses the literal moniker, the last one assigned, for all three arguments.
            CustomImageSpecification customImageSpecification = new CustomImageSpecification (
                moniker,
                moniker,
                moniker);

            customImageSpecification.ApplyTo (ecClass);
            }
         }

      /// <summary>
      /// Setting the maps to null makes GetImage fall back to defaults, and the next AddImages
      /// creates fresh maps.
      /// </summary>
      internal void CleanImages ()
         {
         m_imagesDict = null;
         m_classesDict = null;
         }

      /// <summary>
      /// Both maps are created together when missing. Unlike AddImage, a class is marked handled
      /// only when its image was found, so a class whose image is not found can be retried later.
      /// </summary>
      internal void AddImages (Dictionary<IECClass, string> imagesMonikerList)
         {
         if (m_imagesDict == null)
            {
            m_imagesDict= new Dictionary<string,ECImage>();
            m_classesDict = new Dictionary<string,string>();
            }

         foreach (KeyValuePair<IECClass, string> pair in imagesMonikerList)
            {
            ECImage ecImage;
            if (FoundImage (pair.Value, out ecImage))
               {
               string classMoniker = ImageKey.CreateECInstanceImageMoniker (pair.Key.Schema.Name, pair.Key.Name);
               if (!m_classesDict.ContainsKey (classMoniker))
                  {
                  m_classesDict.Add (classMoniker, classMoniker);
                  ImageKey key = new ImageKey (classMoniker);
                  ecImage.Key = key;
                      ecImage.SuggestedFileName = pair.Key.Schema.Name + "-" + pair.Key.Name;
                  // add
                  string moniker = ImageKey.CreateECClassImageMoniker (pair.Key, "Expanded");
                  if (!m_imagesDict.ContainsKey (moniker))
                     m_imagesDict.Add (moniker, ecImage);

                  moniker = ImageKey.CreateECClassImageMoniker (pair.Key, "Collapsed");
                  if (!m_imagesDict.ContainsKey (moniker))
                     m_imagesDict.Add (moniker, ecImage);

                  moniker = ImageKey.CreateECInstanceImageMoniker (pair.Key.Schema.Name, pair.Key.Name);
                  if (!m_imagesDict.ContainsKey (moniker))
                     m_imagesDict.Add (moniker, ecImage);

                  moniker = ImageKey.CreateECLiteralImageMoniker (ecImage.SuggestedFileName);
                  if (!m_imagesDict.ContainsKey (moniker))
                     m_imagesDict.Add (moniker, ecImage);

                  CustomImageSpecification customImageSpecification = new CustomImageSpecification (
                      moniker,
                      moniker,
                      moniker);

                  customImageSpecification.ApplyTo (pair.Key);
                  }
               }
            }
         }

      /// <summary>
      /// Class, instance and literal keys are answered from the stored images when their moniker is
      /// present. Otherwise those keys, and the other known key types, select a default resource
      /// name for the embedded-image lookup. Unknown key types return null.
      /// </summary>
      public override ECImage GetImage (ECSystem.Repository.RepositoryConnection connection, ImageKey imageKey, Collections.IExtendedParameters extendedParameters)
         {
         string resourceName = string.Empty;
         switch (imageKey.Type)
            {
            case "ECSchemaImage":
               resourceName = "DefaultSchemaImage";
               break;

            case "ECLiteralImage":
                case "ECInstanceImage":
            case "ECClassImage":
               resourceName = "DefaultClassImage";
               if (m_imagesDict != null && this.m_imagesDict.ContainsKey (imageKey.Moniker))
                  {
                  return m_imagesDict[imageKey.Moniker];
                  }
               break;

            case "ECRelationshipClassImage":
               resourceName = "DefaultRelatinoshipClassImage";
               break;

            case "ECPropertyImage":
               resourceName = "DefaultPropertyImage";
               break;

            case "ECRepositoryImage":
               resourceName = "DefaultRepositoryImage";
               break;

            default:
               return null;
            }

         ECImage eCImage = null;
         System.Drawing.Bitmap embeddedImage = GetEmbeddedImage (resourceName, imageKey.Size);
         if (null != embeddedImage)
            {
            eCImage = new ECImage ();
            eCImage.Image = embeddedImage;
            eCImage.IsDefault = false;
            eCImage.SuggestedFileName = resourceName;
            }

         return eCImage;
         }


      /// <summary>
      /// Looks up the named image at 16×16. On success it wraps the image in a new ECImage each
      /// call, so each class gets its own ECImage object.
      /// </summary>
      private bool FoundImage (string imageName, out ECImage ecImage)
         {
         ecImage = null;
         System.Drawing.Size size = new System.Drawing.Size (16, 16);
         System.Drawing.Image image = Bentley.UI.NamedImageManager.Instance.GetImageBySize (imageName, size);
         if (null != image)
            {
            ecImage = new ECImage ();
            ecImage.Image = image;
            ecImage.IsDefault = false;
            ecImage.SuggestedFileName = imageName;
            return true;
            }
         return false;
         }


      /// <summary>
      /// Returns the same key, a class-image type with an empty moniker, for every class, size and
      /// connection.
      /// </summary>
      public override ImageKey GetKeyFromClass (ECSystem.Repository.RepositoryConnection connection, IECClass ecClass, System.Drawing.Size size, Collections.IExtendedParameters extendedParameters)
         {
            return new ImageKey("ECClassImage", string.Empty);
            }

      /// <summary>
      /// Identifies the plugin by the id checked in RegisterImageProvider, with version 4.4.
      /// </summary>
      public override ECSystem.ECPluginIdentifier GetECPluginIdentifier (ECSystem.Session.ECSession session)
         {
         return new ECSystem.ECPluginIdentifier (PLUGIN_ID, PLUGIN_DISPLAY_NAME, PLUGIN_MAJOR_VERSION, PLUGIN_MINOR_VERSION);
         }

      private static System.Drawing.Bitmap GetEmbeddedImage (string imageName, System.Drawing.Size size)
         {
         return null;
         }
      }
   }
