// Stand-in for the civil engine's EC property manipulator contract (declared by no part): a manipulator control that
// edits one EC property value, telling before and after each change; ECPropertyControl implements it.
using System;
using Bentley.EC.Controls;
using Bentley.ECObjects.Instance;

namespace Bentley.RalmeNo.Objects.Presentation
{
    public interface IECPropertyManipulator
    {
        event EventHandler<ValueChangeEventArgs> BeforeChange;
        event EventHandler<ValueChangeEventArgs> AfterChange;
        IECPropertyValue PropertyValue { get; }
        /// <summary>Reopens the editor when it must be; true when it did.</summary>
        bool Restart();
    }
}
