namespace Bentley.RalmeNo
{
    /// <summary>
    /// Creates a Civil service on the first ServiceManager.GetService of its type; a null result is
    /// asked for again on the next request.
    /// </summary>
    /// <typeparam name="Service">Type of the service the loader creates.</typeparam>
    public interface IServiceLoader<Service>
        where Service : class
    {
        Service LoadService();
    }
}
