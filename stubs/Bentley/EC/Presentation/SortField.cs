// Stand-in for the host's sort key of a content view (Bentley.EC.Presentation.SortField): a column name and direction.
namespace Bentley.EC.Presentation
{
    public class SortField
    {
        public SortField(string name, bool sortAscending)
        {
            Name = name;
            SortAscending = sortAscending;
        }

        public string Name { get; }

        public bool SortAscending { get; }
    }
}
