/*
 * Declares the abstract, editable shape of one template component: an ordered set of vertices
 * reachable by index, by name or by feature name, plus naming, material, display and closure
 * settings. Subclasses supply the behaviour, and the static Create hands construction to the
 * template definition factory. The bool members carry one-byte marshalling attributes, so they
 * cross to native code as single bytes.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace Bentley.RalmeNo.GeometryModel.SDK
  {
  public abstract class TemplateComponent
    {
    public abstract TemplateVertex GetVertexAt (int index);
    public abstract TemplateVertex GetVertexByName(string Name);

    [return: MarshalAs(UnmanagedType.U1)]
    public abstract bool HasFeature(string FeatureName);
    /// <summary>
    /// Feature lookup returns a list, so it can hold several vertices for one feature name, whereas
    /// GetVertexByName returns a single vertex.
    /// </summary>
    public abstract List<TemplateVertex> GetVerticesByFeatureName (string FeatureName);
    [return: MarshalAs(UnmanagedType.U1)]
    public abstract bool IsVertexNameIn (string Name);
    [return: MarshalAs(UnmanagedType.U1)]
    public abstract bool AddVertex (TemplateVertex vertex);
    [return: MarshalAs(UnmanagedType.U1)]
    public abstract bool RemoveVertex (string Name);
    /// <summary>
    /// Overload of the name-based RemoveVertex that takes the vertex object itself; both report the
    /// outcome as a bool.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    public abstract bool RemoveVertex (TemplateVertex vertex);
    [return: MarshalAs(UnmanagedType.U1)]
    public abstract bool RemoveVertexAt (int index);
    public abstract int FindVertex (string Name);
    [return:MarshalAs(UnmanagedType.U1)]
    public abstract bool SetEndConditionTarget (EndConditionTarget ect);

    public abstract IEnumerable<TemplateVertex> Vertexes { get; }
    public abstract int VertexCount { get; }
    public abstract bool IsDisplayRule
      {
      [return: MarshalAs (UnmanagedType.U1)]
      get;
      }
    public abstract bool IsClosed
      {
      [return: MarshalAs (UnmanagedType.U1)]
      get;
      [param: MarshalAs(UnmanagedType.U1)]
      set;
      }
    public abstract bool IsNormalComponent
      {
      [return: MarshalAs(UnmanagedType.U1)]
      get;
      }
    public abstract string ComponentName { get; set; }
    public abstract string MaterialName { get; set; }
    public abstract string ParentComponent { get; set; }
    public abstract string Description { get; set; }
    public abstract TemplateComponentType Type { get; set; }
    public abstract string DisplayExpression { get; set; }
    public abstract bool ExcludeFromTopBottomMesh
      {
      [return: MarshalAs(UnmanagedType.U1)]
      get;
      [param: MarshalAs(UnmanagedType.U1)]
      set;
      }
    public abstract string MaterialPath { get; set; }
    public abstract string NameOverride { get; set; }

    /// <summary>
    /// Forwards all six arguments unchanged and in the same order to the factory instance, so the
    /// concrete type returned is whatever that factory builds.
    /// </summary>
    public static TemplateComponent Create(string name
      , string material
      , TemplateComponentType type
      , [MarshalAs(UnmanagedType.U1)] bool closed
      , string displayExpression
      , string parentComponent)
      {
      return TemplateDefinitionFactory.GetInstance().CreateTemplateComponent(name, material, type, closed, displayExpression, parentComponent);
      }
    }
  }
