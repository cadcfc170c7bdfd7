using Bentley.InRoads.Sdk.Cogo;
using Bentley.InRoads.Sdk.Profile;
using Bentley.InRoads.Sdk.CrossSection;
using Bentley.InRoads.Sdk.Dtm;
using Bentley.InRoads.Sdk.Common;
using Bentley.InRoads.Sdk.Utilities;

namespace Bentley.InRoads.Sdk
{
   /// <summary>
   /// SdkManager class which represents all origin SDK elements of a geometric project
   /// </summary>
   public class SdkManager
   {
      /// <summary>
      /// Initializes the SDK.
      /// </summary>
      public static void Initialize()
      {
         // The collection singletons may already have scanned the engine during type
         // initialization, so call this before the first use of SdkManager.
         Error.CheckStandard(InRoadsSDKPort.scadSDK_initialize());
      }

      /// <summary>
      /// Gets the project collection.
      /// </summary>
      public static ProjectCollection Projects
      {
         get
         {
            // Projects, CrossSections and Profiles return shared singletons, while Surfaces and
            // FeatureFilters build a new collection on every read.
            return ProjectCollection.Instance;
         }
      }

      /// <summary>
      /// Gets the CrossSection collection object
      /// </summary>
      public static CrossSectionSetCollection CrossSections
      {
         get
         {
            return CrossSectionSetCollection.Instance;
         }
      }

      /// <summary>
      /// Gets the Profile collection object
      /// </summary>
      public static ProfileSetCollection Profiles
      {
         get
         {
            return ProfileSetCollection.Instance;
         }
      }

      /// <summary>
      /// Gets the Surface collection object
      /// </summary>
      public static SurfaceCollection Surfaces
      {
         get
         {
            // A fresh collection on each access rescans the engine, so keep a reference if looping
            // more than once.
            return new SurfaceCollection(); ;
         }
      }

      /// <summary>
      /// Gets the feature filter collection object
      /// </summary>
      public static FeatureFilterCollection FeatureFilters
      {
         get
         {
            // Each access queries the engine's filter list again.
            return new FeatureFilterCollection();
         }
      }
   }
}
