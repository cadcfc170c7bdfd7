namespace Bentley.RalmeNo.Annotation
{
  /// <summary>
  /// The view, point and aperture of a target-finding operation, handed to a provider's GetTargetElement
  /// (ManagedAnnotationTargetFinder wraps the native engine's finder).
  /// </summary>
  public interface IAnnotationTargetFinder
  {
  }
}
