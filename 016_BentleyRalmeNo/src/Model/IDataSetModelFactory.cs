/*
 * Creates a new model whose type is constrained to DataSetModel.
 */
namespace Bentley.RalmeNo.Model
{
    public interface IDataSetModelFactory<T> where T : DataSetModel
    {
        T CreateDataSetModel();
    }
}
