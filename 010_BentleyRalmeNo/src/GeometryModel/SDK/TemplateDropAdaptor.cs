/*
 * Hands a native template drop collection pointer to the base enumerator unchanged.
 */
namespace Bentley.RalmeNo.GeometryModel.SDK
{
	class TemplateDropAdaptor : Bentley.RalmeNo.SDK.NativeTemplateDropEnumeratorBase
	{
		#region ctors/dtors
		public unsafe TemplateDropAdaptor(Cif.SDK.NativeTemplateDropCollection* col) : 
			base(col)
		{}
		#endregion
	}
}
