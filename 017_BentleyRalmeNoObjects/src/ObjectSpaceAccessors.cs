using System;
using System.Collections.Generic;
using ECQuery = Bentley.EC.Persistence.Query.ECQuery;
using Bentley.Collections;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.Objects
{
    /// <summary>
    /// Used for retrieving objects that are no interested by read only.
    /// </summary>
    [KeyName ("BCO.IsNoInterestedByReadOnly")]
    public class IsNoInterestedByReadOnlyAccessor : NamedValueAccessor<IsNoInterestedByReadOnlyAccessor, Boolean>
    {
    }

    /// <summary>
    /// Used for retrieving the directed constraint classes.
    /// </summary>
    [KeyName ("BCO.DirectedRelationshipConstraintClasses")]
    public class DirectedRelationshipConstraintClassesAccessor : NamedValueAccessor<DirectedRelationshipConstraintClassesAccessor, List<IECRelationshipConstraintClass>>
    {
    }

    /// <summary>
    /// Used for retrieving the instance Id.
    /// </summary>
    [KeyName ("BCO.InstanceId")]
    public class InstanceIdAccessor : NamedValueAccessor<InstanceIdAccessor, string>
    {
    }

    /// <summary>
    /// Used for retrieving the ECQuery.
    /// </summary>
    [KeyName ("BCO.ECQuery")]
    public class ECQueryAccessor : NamedValueAccessor<ECQueryAccessor, ECQuery>
    {
    }

    /// <summary>
    /// Indicates whether this is a post commit change set.
    /// </summary>
    [KeyName ("BCO.PostCommitChangeSet")]
    public class PostCommitChangeSetAccessor : NamedValueAccessor<PostCommitChangeSetAccessor, Boolean>
    {
    }
}
