/*
 * Factory method that returns an IObjectAgenda for a caller to fill and use.
 */
namespace Bentley.RalmeNo.CadSystem
{
    public interface IObjectAgendaFactory
    {
        IObjectAgenda GetNewObjectAgenda();
    }
}
