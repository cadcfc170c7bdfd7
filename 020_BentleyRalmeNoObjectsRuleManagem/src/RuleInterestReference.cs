/*
 * Wraps any object a rule declares interest in, read-only; a null object is stored unchanged.
 */
namespace Bentley.RalmeNo.Objects.RuleManagement
{
public class RuleInterestReference
    {
    private object m_object;
    public RuleInterestReference (object obj)
        {
        m_object = obj;
        }

    public object ReferencedObject
        {
        get { return m_object; }
        }
    }
}
