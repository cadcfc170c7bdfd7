/*
 * Declares abstract data holders for template geometry rules: a point constraint that ties a point
 * to one or two parent points by a typed value, and an end condition target that describes
 * offsets, benching and priority. Each has static Create methods that only forward their arguments
 * to the template definition factory, so subclasses supply the storage.
 */
using System;
using System.Runtime.InteropServices;

namespace Bentley.RalmeNo.GeometryModel.SDK
  {
  public abstract class TemplatePointConstraint
    {
    public abstract ConstraintType Type { get; set; }
    /// <summary>
    /// These four flags have getters only; among the kind-related members, only Type has a setter.
    /// </summary>
    public abstract bool IsHorizonal {
      [return:MarshalAs(UnmanagedType.U1)]
      get; }
    public abstract bool IsVertical
      {
      [return: MarshalAs(UnmanagedType.U1)]
      get;
      }
    public abstract bool IsSlope
      {
      [return: MarshalAs(UnmanagedType.U1)]
      get;
      }
    public abstract bool IsNone
      {
      [return: MarshalAs(UnmanagedType.U1)]
      get;
      }
    public abstract string ParentPointName { get; set; }
    public abstract double Value { get; set; }
    public abstract string ParentPointName2 { get; set; }
    public abstract string ParametricLabel { get; set; }

    public static TemplatePointConstraint Create(ConstraintType type, double value, string parentName, string parentName2)
      {
      return TemplateDefinitionFactory.GetInstance().CreateTemplatePointConstraint(type, value, parentName, parentName2);
      }
    /// <summary>
    /// The two-parent overload above passes parentName2; this one omits it and calls the factory's
    /// three-argument variant instead.
    /// </summary>
    public static TemplatePointConstraint Create(ConstraintType type, double value,string parentName)
      {
      return TemplateDefinitionFactory.GetInstance ().CreateTemplatePointConstraint (type, value, parentName);
      }
    }

  public abstract class EndConditionTarget
    {
    public abstract string TargetName { get; set; }
    public abstract string ParentName { get; set; }
    public abstract string DatumPointName { get; set; }
    public abstract double HorizontalOffset { get; set; }
    public abstract double VerticalOffset { get; set; }
    public abstract double BenchDatum { get; set; }
    public abstract double BenchStep { get; set; }
    public abstract double SlopeRoundingLength { get; set; }
    public abstract int MaximumBenchingSteps { get; set; }
    public abstract int Priority { get; set; }
    public abstract EndConditionTargetType TargetType { get; set; }
    public abstract bool UseBenching
      {
      [return: MarshalAs(UnmanagedType.U1)]
      get;
      [param: MarshalAs(UnmanagedType.U1)]
      set;
      }
    public abstract EndConditionDatumType DatumType { get; set; }

    /// <summary>
    /// Parameters are forwarded by position, and maximumBenchSteps comes before benchDatum here,
    /// unlike the property order, so any change to this list must match the factory method's
    /// parameter order.
    /// </summary>
    public static EndConditionTarget Create (string targetName
      , double horzOffset
      , double vertOffset
      , int maximumBenchSteps
      , double benchDatum
      , double benchStep
      , double slopeRoundingLength
      , int priority
      , EndConditionTargetType targetType
      , [MarshalAs (UnmanagedType.U1)] bool useBenching
      , EndConditionDatumType datumType)
      {
      return TemplateDefinitionFactory.GetInstance ().CreateEndConditionTarget (targetName, horzOffset, vertOffset, maximumBenchSteps, benchDatum, benchStep, slopeRoundingLength, priority, targetType, useBenching, datumType);
      }
    }
  }
