namespace Bentley.RalmeNo.CadSystem
    {
    /// <summary>
    /// interface to create a model manager
    /// </summary>
    public interface IDgnLibModelManagerFactory
        {
        /// <summary>
        /// Creates a model manager for a given model provider 
        /// </summary>
        /// <param name="dgnModelProvider">Model provider of workspace or application models</param>
        /// <returns>A new IDgnLibModelManager</returns>
        IDgnLibModelManager Create(IDgnLibModelProvider dgnModelProvider);

        /// <summary>
        /// Creates a model manager for a given selector provider 
        /// </summary>
        /// <param name="dgnSelectorProvider">Selector provider of subsets of workspace or application models</param>
        /// <returns>A new IDgnLibModelManager</returns>
        IDgnLibModelManager Create(IDgnLibSelectorProvider dgnSelectorProvider);
        }
    }
