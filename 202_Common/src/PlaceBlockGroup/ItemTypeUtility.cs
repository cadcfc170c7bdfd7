using Bentley.DgnPlatformNET.DgnEC;

namespace PlaceBlockGroup
{
	/// <summary>
	/// Item type libraries of the active file, by name: creating an empty one (written to the file) and finding it again.
	/// </summary>
	internal static class ItemTypeUtility
	{
		public static bool CreateNewLibrary(string libraryName, out string log)
		{
			using (ItemTypeLibrary library = ItemTypeLibrary.Create(libraryName, Program.ActiveDgnFile))
			{
				bool written = library.Write();
				log = written ? "ITEM TYPE LIBRARY CREATED: " + libraryName : "ERROR CREATING ITEM TYPE LIBRARY: " + libraryName;
				return written;
			}
		}

		public static ItemTypeLibrary GetItemTypeLibarayByName(string libraryName)
		{
			return ItemTypeLibrary.FindByName(libraryName, Program.ActiveDgnFile);
		}
	}
}
