internal partial class Module1
{
	/// <summary>
	/// Calls bsl, then returns the ViewInfo of the viewport at viewIndex, or a null pointer when no
	/// viewport comes back, so callers must check.
	/// </summary>
	internal static unsafe global::Bentley.DgnPlatform.ViewInfo* GetViewInfo(int viewIndex)
	{
		global::Module1.bsl();
		global::Bentley.DgnPlatform.Viewport* viewport = (global::Bentley.DgnPlatform.Viewport*)global::Module1.bsm(global::Module1.bsk(), viewIndex);
		if (viewport != null)
		{
			return global::Module1.bsj(viewport);
		}
		return (global::Bentley.DgnPlatform.ViewInfo*)(void*)0;
	}
}
