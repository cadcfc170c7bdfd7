namespace Bentley.RalmeNo.Annotation
{
  /// <summary>
  /// A provider of annotation targets: a managed one (AnnotationTargetProvider) or the wrapper of a native one
  /// (AnnotationTargetProviderWrapper). Each is handed to the native engine through its native counterpart.
  /// </summary>
  public interface IAnnotationTargetProvider
  {
  }
}
