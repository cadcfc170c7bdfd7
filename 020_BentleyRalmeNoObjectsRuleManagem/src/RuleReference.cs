/*
 * Links a found rule to whether it is a target, plus an optional substitute visible only inside
 * the assembly.
 */
using System;
using Bentley.Exceptions;

namespace Bentley.RalmeNo.Objects.RuleManagement
{
public class RuleReference
    {
    private IRule m_rule;
    private bool  m_isTarget;
    private object m_substitute;

    internal RuleReference (IRule rule, bool isTarget, object substitute)
        {
        // The throw always fires for a null rule, so Rule is never null on a constructed
        // reference.
        if (rule == null)
            throw ThrowingPolicy.Apply (new ArgumentNullException ("rule"));
        m_rule = rule;
        m_isTarget = isTarget;
        m_substitute = substitute;
        }

    public IRule Rule
        {
        get { return m_rule; }
        }

    public bool IsTarget
        {
        get { return m_isTarget; }
        }

    internal object Substitute
        {
        get { return m_substitute; }
        }
    }
}
