// Stand-in for the terrain assembly's native DTMFeatureIDCallbackForwarder (global namespace): the native object that forwards an engine
// callback to its managed delegate; the module class only points at it.
public struct DTMFeatureIDCallbackForwarder
{
}
