/*
 * Lets a slave object borrow its presentation behavior from whatever handler its master's handler
 * assigns to it. Derived classes supply only GetMasterObject, since every other member is sealed.
 * GetSlaveHandler resolves the master, looks up the master's ObjectHandler through
 * ObjectHandlerManager and asks it for the slave's handler. Most members then forward the call,
 * still passing the slave object, to that delegate. They fall back to null, false, None or a no-op
 * when any lookup step yields null, while a few members return fixed values instead of delegating.
 */
using System.Collections;
using System.Collections.Generic;

using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.UI;

using Bentley.RalmeNo.CadSystem;
using Bentley.RalmeNo.Graphics;
using Bentley.RalmeNo.LinearGeometry;

namespace Bentley.RalmeNo.Objects.Presentation
  {
  /// <summary>
  /// Base class for creating handlers for slave objects which represent masters
  /// </summary>
  /// <seealso cref="Bentley.RalmeNo.Objects.Presentation.ObjectHandler" />
  /// <seealso cref="Bentley.RalmeNo.CadSystem.IDisplayHandler" />
  /// <seealso cref="Bentley.RalmeNo.Graphics.IDrawHandler" />
  public abstract class SlaveRepresentationHandler : ObjectHandler, IDisplayHandler, IDrawHandler
    {
    /// <summary>
    /// Gets the master.
    /// </summary>
    /// <param name="slave">The slave.</param>
    /// <returns>
    /// The master object.
    /// </returns>
    protected abstract object GetMasterObject (object slave);
    /// <summary>
    /// The handler is resolved again on every call, with no caching: slave to master through the
    /// subclass, master to handler through the manager, then handler to the slave's own handler. A
    /// null at any of the three steps ends the chain with null, which every caller treats as having
    /// no delegate.
    /// </summary>
    private ObjectHandler GetSlaveHandler (object obj)
      {
      object master = GetMasterObject(obj);
      if (null == master)
        return null;
      ObjectHandler masterHandler = Bentley.RalmeNo.Objects.Presentation.ObjectHandlerManager.Instance.GetHandler(master);
      if (null == masterHandler)
        return null;
      return masterHandler.GetHandlerForSlave(obj);
      }

    public sealed override PresentationFilterReturnValue FilterProperty (object obj, string requestor, string controlType, string propertyEnabler, string category, string stateFileName, IECPropertyValue propertyValue, ECInstanceListSet instanceListSet)
      {
      // With no delegate, property filtering returns None, so the slave gets no filtering of its
      // own.
      ObjectHandler refHandler = GetSlaveHandler(obj);
      if (null == refHandler)
        return PresentationFilterReturnValue.None;
      return refHandler.FilterProperty(obj, requestor, controlType, propertyEnabler, category, stateFileName, propertyValue, instanceListSet);
      }
    public sealed override bool FilterManipulatorControl (object obj, IECPropertyValue propertyValue, ManipulatorControl manipulatorControl)
      { 
      ObjectHandler refHandler = GetSlaveHandler(obj);
      // Short-circuit evaluation returns false without a delegate and never calls into a null
      // handler.
      return null!= refHandler && refHandler.FilterManipulatorControl (obj, propertyValue, manipulatorControl);
      }
    /// <summary>
    /// The handler acts as its own display and draw handler, and the explicit interface
    /// implementations below do the forwarding.
    /// </summary>
    public sealed override IDisplayHandler   DisplayHandler  { get { return this; } }
    public sealed override IDrawHandler      DrawHandler     { get { return this; } }
    /// <summary>
    /// No navigation object, transform manipulator or entry hits provider is offered for slaves,
    /// whatever the master's handler provides.
    /// </summary>
    public sealed override NavObject         NavObject       { get { return null;  } }
    public sealed override ITransformManipulator      TransformManipulator    { get { return null; } }
    public sealed override IEnumerable GetFriendsForProperties (IObjectSpace objectSpace, object obj)
      { 
      // The null-conditional call gives callers null, not an empty sequence, when there is no
      // delegate.
      return GetSlaveHandler(obj)?.GetFriendsForProperties (objectSpace, obj);
      }
    public sealed override IEnumerable GetIModelFriendsForProperties (IObjectSpace objectSpace, object obj)
      {
      return GetSlaveHandler(obj)?.GetIModelFriendsForProperties (objectSpace, obj);
      }

    public sealed override bool IncludeInIModel (IObjectSpace objectSpace, object obj)
      {
      // The master classes are already including us in the iModel.
      // We just pass through all calls to them
      return false;
      }
    string IDisplayHandler.GetPathDescription(object obj, IDisplayPath path)
      {
      // Each display and draw member casts the delegate to the interface it needs. A delegate that
      // does not implement that interface counts as missing and yields null, false or nothing.
      var refHandler = GetSlaveHandler(obj) as IDisplayHandler;
      if (null == refHandler)
        return null;
      return refHandler.GetPathDescription(obj, path);
      }

    string IDisplayHandler.GetDescription(object obj, int desiredLength)
      {
      var refHandler = GetSlaveHandler(obj) as IDisplayHandler;
      if (null == refHandler)
        return null;
      return refHandler.GetDescription(obj, desiredLength);
      }

    string IDisplayHandler.GetDisplayName(object obj)
      {
      var refHandler = GetSlaveHandler(obj) as IDisplayHandler;
      if (null == refHandler)
        return null;
      return refHandler.GetDisplayName(obj);
      }

    bool IDisplayHandler.IsNamed(object obj)
      {
      var refHandler = GetSlaveHandler(obj) as IDisplayHandler;
      if (null == refHandler)
        return false;
      return refHandler.IsNamed(obj);
      }
    void IDrawHandler.Draw(object obj, IViewContext viewContext)
      {
      var refHandler = GetSlaveHandler(obj) as IDrawHandler;
      // Drawing is skipped silently without a delegate, so a slave whose lookup fails renders
      // nothing.
      if (null == refHandler)
        return;
      refHandler.Draw(obj, viewContext);
      }

    bool IDrawHandler.GetDisplayInfo(object obj, IDisplayInfo displayInfo)
      {
      var refHandler = GetSlaveHandler(obj) as IDrawHandler;
      if (null == refHandler)
        return false;
      return refHandler.GetDisplayInfo(obj, displayInfo);
      }

    public sealed override bool RequiresContextToGatherFriendsForManipulators
      {
      // Reported as false whatever the delegate's own setting is, although the context-taking
      // overload below still forwards when it is called.
      get { return false; }
      }
    protected internal sealed override IEnumerable<ObjectReference> GetFriendsForManipulators (IObjectSpace objectSpace, object obj)
      {
      return GetSlaveHandler(obj)?.GetFriendsForManipulators (objectSpace, obj);
      }

    protected internal sealed override IEnumerable<ObjectReference> GetFriendsForManipulators (IObjectSpace objectSpace, object obj, IManipulatorContext manipulatorContext)
      {
      return GetSlaveHandler(obj)?.GetFriendsForManipulators (objectSpace, obj, manipulatorContext);
      }
    public sealed override object GetParentForSelectionExpand (object obj)
      {
      return GetSlaveHandler(obj)?.GetParentForSelectionExpand (obj);
      }
    public sealed override IEnumerable GetFriendsForActions (IObjectSpace objectSpace, object obj)
      {
      return GetSlaveHandler(obj)?.GetFriendsForActions (objectSpace, obj);
      }
    public sealed override IEntryHitsProvider    EntryHitsProvider     { get { return null; } }
    /// <summary>
    /// Quick tools, quick properties, quick delete and command availability are enabled
    /// unconditionally, without consulting the master or the delegate.
    /// </summary>
    public sealed override bool                  AllowsQuickTools      { get { return true; } }
    public sealed override bool                  AllowsQuickPropertiesTool { get { return true; } }
    public sealed override bool                  AllowsQuickDeleteTool (object obj)
      {
      return true;
      }
    public sealed override bool IsCommandAvailable
      {
      get { return true; }
      }
    /// <summary>
    /// Returns true if the native manipulator should be honored when no object specific manipulators are requested.
    /// If no handler is found for <paramref name="obj" />, the result is true.
    /// </summary>
    /// <param name="obj">The object.</param>
    /// <returns>
    ///   <c>true</c> if [honor native manipulator when no others] is honored; otherwise, <c>false</c>.
    /// </returns>
    public sealed override bool HonorNativeManipulatorWhenNoOthers (object obj)
      {
      ObjectHandler refHandler = GetSlaveHandler(obj);
      // Unlike the other forwarders, this one falls back to true, so the native manipulator stays
      // honored when no delegate is found.
      if (null == refHandler)
        return true;
      return refHandler.HonorNativeManipulatorWhenNoOthers(obj);
      }
    protected internal sealed override ObjectHandler GetHandlerForSlave (object slave)
      {
      // A slave handler never assigns handlers to further slaves. If a master is itself handled by
      // a SlaveRepresentationHandler, GetSlaveHandler for that master's slaves therefore ends with
      // null.
      return null;
      }
    }
  }
