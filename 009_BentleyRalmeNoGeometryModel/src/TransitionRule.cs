using System;

using Bentley.ECSystem.Logging;
using Bentley.Logging;

using Bentley.GeometryNET;

using Bentley.TerrainModelNET;

using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.LinearGeometry.Regression;
using Bentley.RalmeNo.LinearGeometry.ComplexConstructions;

namespace Bentley.RalmeNo.GeometryModel
   {
   /// <summary>
   ///   Base class for a transition rule.
   /// </summary>
   public abstract class TransitionRule : BackAndAheadElementsRule
      {
      #region Inner types definitions

      /// <summary>
      /// Holds one static logger, created when the type is first used, under a fixed category
      /// string. The Log property returns that same instance every time.
      /// </summary>
      internal class Logger
         {
         private static ILogger s_logger = LoggerManager.CreateLogger("Bentley.RalmeNo.GeometryModel.TransitionRule");

         public static ILogger Log
            {
            get { return s_logger; }
            }
         }

      /// <summary>
      /// Each member's numeric value is the integer key used with the base class entry store
      /// (GetEntry, AddEntry, ReplaceEntry, RemoveEntry). The getters and setters below must use
      /// the same member for a given entry. Changing a value would make the getters look under a
      /// different key from the one the entry was stored with.
      /// </summary>
      private enum EntryTag
         {
         BackTransitionEntry                 = 3,
         AheadTransitionEntry                = 4,
         BackTransitionRadius                = 5,
         AheadTransitionRadius               = 6,
         BackTransitionAheadSpiralEntry      = 20,
         AheadTransitionBackSpiralEntry      = 21,
         BackTransitionIntermediateElementLength  = 22,
         AheadTransitionIntermediateElementLength  = 23
         }

      #endregion

      /// <summary>
      /// The four method fields start as None, so a rule built with the parameterless constructor
      /// reports no transition on either side until a Set...Definition call changes them. Each
      /// instance gets its own OptionEntry objects, which the setters later update through .Value.
      /// </summary>
      private OptionEntry<TransitionDefinitionMethod> m_backTransitionDefinitionMethod = new OptionEntry<TransitionDefinitionMethod>(TransitionDefinitionMethod.None);
      private OptionEntry<TransitionDefinitionMethod> m_aheadTransitionDefinitionMethod = new OptionEntry<TransitionDefinitionMethod>(TransitionDefinitionMethod.None);
      private OptionEntry<TransitionDefinitionMethod> m_backTransitionAheadSpiralDefinitionMethod = new OptionEntry<TransitionDefinitionMethod>(TransitionDefinitionMethod.None);
      private OptionEntry<TransitionDefinitionMethod> m_aheadTransitionBackSpiralDefinitionMethod = new OptionEntry<TransitionDefinitionMethod>(TransitionDefinitionMethod.None);
      /// <summary>
      /// The transition types start as Simple. The Set...Definition methods switch them to
      /// DoubleSpiral, and the Get...Definition methods branch on them.
      /// </summary>
      private OptionEntry<TransitionDefinitionType>   m_backTransitionType = new OptionEntry<TransitionDefinitionType>(TransitionDefinitionType.Simple);
      private OptionEntry<TransitionDefinitionType>   m_aheadTransitionType = new OptionEntry<TransitionDefinitionType>(TransitionDefinitionType.Simple);

      /// <summary>
      /// Adds no entries and leaves both transitions at method None and type Simple, so every entry
      /// getter below returns null until a definition is set.
      /// </summary>
      internal TransitionRule()
         : base()
         {}
      
      /// <summary>
      ///   Initializes a new instance of the <see cref="TransitionRule"/> base class
      /// </summary>
      /// <param name="civilModel"></param>
      /// <param name="backElementReference"></param>
      /// <param name="backOffset"></param>
      /// <param name="backTransitionDefinition"></param>
      /// <param name="aheadElementReference"></param>
      /// <param name="aheadOffset"></param>
      /// <param name="aheadTransitionDefinition"></param>
      /// <param name="truncateOption"></param>
      /// <param name="constrainedPointEntity2dFactory"></param>
      public TransitionRule(CivilModel civilModel, LinearEntity2d backElementReference, OffsetEntry backOffset, TransitionDefinition backTransitionDefinition,
                                                   LinearEntity2d aheadElementReference, OffsetEntry aheadOffset, TransitionDefinition aheadTransitionDefinition,
                                                   OptionEntry<TransitionExtendOrTrimElementOption> truncateOption, IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)
                : base (civilModel, backElementReference, backOffset, aheadElementReference, aheadOffset, truncateOption, constrainedPointEntity2dFactory)
         {
         // Runs after the base constructor has stored the elements, offsets and truncate option,
         // because both calls add entries to the base store. The back transition is set before the
         // ahead one; the two touch disjoint tags, so neither overwrites the other's entries.
         SetBackTransitionDefinition(backTransitionDefinition);
         SetAheadTransitionDefinition(aheadTransitionDefinition);
         }

      #region Public Properties

      /// <summary>
      /// Returns the transition entry applied in the transition at the back.
      /// </summary>
      public Entry BackTransitionEntry
         {
         // Returns whatever is stored under the tag. The setters treat a null result as "no entry
         // stored", and they remove this entry when the back method is None.
         get { return GetEntry((int) EntryTag.BackTransitionEntry); }
         }

      /// <summary>
      /// Returns the radius entry applied in the transition at the back (if <see cref="BackTransitionEntry">BackTransitionEntry</see> defined by curve).
      /// </summary>
      public RadiusEntry BackTransitionRadius
         {
         // A direct cast, not "as", so a stored entry of another type would throw
         // InvalidCastException here instead of yielding null. The value is null when the back
         // method is not one of the three curve methods.
         get { return (RadiusEntry)GetEntry((int) EntryTag.BackTransitionRadius); }
         }
      
      /// <summary>
      /// Returns the radius entry applied in the transition ahead (if <see cref="AheadTransitionEntry">AheadTransitionEntry</see> defined by curve).
      /// </summary>
      public RadiusEntry AheadTransitionRadius
         {
         get { return (RadiusEntry)GetEntry((int) EntryTag.AheadTransitionRadius); }
         }

      /// <summary>
      /// Returns the transition entry applied in the transition ahead.
      /// </summary>
      public Entry AheadTransitionEntry
         {
         get { return GetEntry((int) EntryTag.AheadTransitionEntry); }
         }

      /// <summary>
      /// Returns or sets the transition definition method applied in the back transition.
      /// </summary>
      /// <remarks>
      /// Use method <see cref="SetBackTransitionDefinition"/> to set atomically the transition definition method, transition entry and/or radius entry.
      /// </remarks>
      public OptionEntry<TransitionDefinitionMethod> BackTransitionDefinitionMethod
         {
         // Assigning this property swaps the whole OptionEntry and leaves the stored entries as
         // they are. SetBackTransitionDefinition instead updates the method value and the matching
         // entries together.
         get { return m_backTransitionDefinitionMethod; }
         set { m_backTransitionDefinitionMethod = value; }
         }

      /// <summary>
      /// Returns or sets the transition definition method applied in the ahead transition.
      /// </summary>
      /// <remarks>
      /// Use method <see cref="SetAheadTransitionDefinition"/> to set atomically the transition definition method, transition entry and/or radius entry.
      /// </remarks>
      public OptionEntry<TransitionDefinitionMethod> AheadTransitionDefinitionMethod
         {
         get { return m_aheadTransitionDefinitionMethod; }
         set { m_aheadTransitionDefinitionMethod = value; }
         }

      /// <summary>
      /// Returns or sets the transition definition method applied in the back transition of the spiral at the ahead transition.
      /// </summary>
      /// <remarks>
      /// Use method <see cref="SetAheadTransitionDefinition"/> to set atomically the transition definition method, transition entry and/or radius entry.
      /// </remarks>
      public OptionEntry<TransitionDefinitionMethod> BackTransitionAheadSpiralDefinitionMethod
         {
         // Holds None unless the back transition is a double spiral. GetBackTransitionDefinition
         // passes it as the method of the double spiral's ahead spiral.
         get { return m_backTransitionAheadSpiralDefinitionMethod; }
         set { m_backTransitionAheadSpiralDefinitionMethod = value; }
         }

      /// <summary>
      /// Returns or sets the transition definition method applied in the ahead transition of the spiral at the back transition.
      /// </summary>
      /// <remarks>
      /// Use method <see cref="SetBackTransitionDefinition"/> to set atomically the transition definition method, transition entry and/or radius entry.
      /// </remarks>
      public OptionEntry<TransitionDefinitionMethod> AheadTransitionBackSpiralDefinitionMethod
         {
         // Holds None unless the ahead transition is a double spiral. GetAheadTransitionDefinition
         // passes it as the method of the double spiral's back spiral.
         get { return m_aheadTransitionBackSpiralDefinitionMethod; }
         set { m_aheadTransitionBackSpiralDefinitionMethod = value; }
         }


      /// <summary>
      /// Returns the back transition ahead spiral entry in a back and ahead transition.
      /// </summary>
      public Entry BackTransitionAheadSpiralEntry
          {
          // Stored only while the back transition is a double spiral; SetBackTransitionDefinition
          // removes it when a simple definition is set.
          get { return GetEntry((int)EntryTag.BackTransitionAheadSpiralEntry); }
          }

      /// <summary>
      /// Returns the ahead transition back spiral entry in a back and ahead transition.
      /// </summary>
      public Entry AheadTransitionBackSpiralEntry
          {
          get { return GetEntry((int)EntryTag.AheadTransitionBackSpiralEntry); }
          }

      /// <summary>
      /// Returns the back transition intermediate element length in a back and ahead transition.
      /// </summary>
      public DistanceEntry BackTransitionIntermediateElementLengthEntry
          {
          // A direct cast to DistanceEntry. It is null unless the back transition is a double
          // spiral, and GetBackTransitionTangentGeometry looks for a tangent only when this entry
          // exists and its value is above zero.
          get { return (DistanceEntry) GetEntry((int)EntryTag.BackTransitionIntermediateElementLength); }
          }

      /// <summary>
      /// Returns the ahead transition intermediate element length in a back and ahead transition.
      /// </summary>
      public DistanceEntry AheadTransitionIntermediateElementLengthEntry
          {
          get { return (DistanceEntry)GetEntry((int)EntryTag.AheadTransitionIntermediateElementLength); }
          }

      /// <summary>
      /// Either Simple or DoubleSpiral. It is set only by SetBackTransitionDefinition and decides
      /// whether GetBackTransitionDefinition builds a one-spiral or a two-spiral definition.
      /// </summary>
      internal OptionEntry<TransitionDefinitionType> BackTransitionType
         {
         get { return m_backTransitionType;  }
         set { m_backTransitionType = value; }
         }

      internal OptionEntry<TransitionDefinitionType> AheadTransitionType
         {
         get { return m_aheadTransitionType; }
         set { m_aheadTransitionType = value; }
         }

      /// <summary>
      /// When a derived rule returns true, GetBackTransitionGeometry does not read a radius from
      /// the back element, so it passes a back radius of 0 to NumberOfComponents.
      /// </summary>
      internal virtual bool IsInfiniteRadiusAtStart
         {
         get { return false; }
         }

      internal virtual bool IsInfiniteRadiusAtEnd
         {
         get { return false; }
         }

      /// <summary>
      /// The exact runtime type that GetTargetMainElementGeometry searches for among the target's
      /// components. It is compared with GetType() ==, so a subclass of this type does not match.
      /// </summary>
      internal virtual Type MainElementType
         {
         get { return typeof(CircularArc); }
         }

      #endregion

      #region Overridden Methods

      /// <summary>
      /// Model integrity checking of this object's data including entries.
      /// </summary>
      /// <param name="report"></param>
      protected override void CheckIntegrity(ModelIntegrityReport report)
         {
         // Both offset checks always run, so a rule that lacks both offsets gets two log lines
         // before the definition checks run.
         if (null == BackOffset)
            report.AddLog(true, this, " : Missing BackOffset.");
         if (null == AheadOffset)
            report.AddLog(true, this, " : Missing AheadOffset.");
         // The definitions are rebuilt from the current entries and method fields on every call,
         // so the check reflects the stored state rather than the object that was last passed to a
         // setter.
         GetBackTransitionDefinition().CheckIntegrity(report, this);
         GetAheadTransitionDefinition().CheckIntegrity(report, this);
         }

      #endregion
      
      /// <summary>
      /// Exposes the raw integer keys so code outside this class can address these entries in the
      /// base entry store without seeing the private enum.
      /// </summary>
      internal int AheadTransitionEntryTag
         { 
         get { return (int) EntryTag.AheadTransitionEntry ;}
         }

      internal int BackTransitionEntryTag
         { 
         get { return (int) EntryTag.BackTransitionEntry ;}
         }

      /// <summary>
      /// Sets transition definition at the back.
      /// </summary>
      /// <param name="transitionDefinition"></param>
      /// <remarks>
      /// Use this method to set atomically the transition definition method, transition entry and/or radius entry.
      /// </remarks>
      public virtual void SetBackTransitionDefinition(TransitionDefinition transitionDefinition)
         {
         // Reset to Simple first. The double-spiral branch below raises it to DoubleSpiral, and
         // the simple branch writes Simple again.
         BackTransitionType.Value = TransitionDefinitionType.Simple;
         BackTransitionSpiralType.Value = transitionDefinition.SpiralType;
         // For a double spiral, the definition's AheadEntry and intermediate length are stored
         // under the back transition's ahead-spiral tags, and its Entry goes under
         // BackTransitionEntry further down. GetBackTransitionDefinition reads them back in the
         // same positions.
         if (transitionDefinition.IsDoubleSpiral)
            {
            // The same pattern is used for every entry: add one when none is stored, replace it
            // when the stored one compares unequal to the definition's entry, and leave it alone
            // when they are equal. What gets stored is the result of ShallowCopy, not the
            // definition's own entry object.
            if (BackTransitionAheadSpiralEntry == null)
                AddEntry((int)EntryTag.BackTransitionAheadSpiralEntry, transitionDefinition.AheadEntry.ShallowCopy());
            else if (BackTransitionAheadSpiralEntry != transitionDefinition.AheadEntry)
                ReplaceEntry((int)EntryTag.BackTransitionAheadSpiralEntry, BackTransitionAheadSpiralEntry, transitionDefinition.AheadEntry.ShallowCopy());

            // The intermediate element length is kept as its own entry, so
            // GetBackTransitionTangentGeometry can test its value without rebuilding the
            // definition.
            if (BackTransitionIntermediateElementLengthEntry == null)
                AddEntry((int)EntryTag.BackTransitionIntermediateElementLength, transitionDefinition.IntermediateElmentLengthEntry.ShallowCopy());
            else if (BackTransitionIntermediateElementLengthEntry != transitionDefinition.IntermediateElmentLengthEntry)
                ReplaceEntry((int)EntryTag.BackTransitionIntermediateElementLength, BackTransitionIntermediateElementLengthEntry, transitionDefinition.IntermediateElmentLengthEntry.ShallowCopy());

            BackTransitionType.Value = TransitionDefinitionType.DoubleSpiral;
            m_backTransitionAheadSpiralDefinitionMethod.Value = transitionDefinition.AheadSpiralDefinitionMethod;
            }
         else
            {
            // Switching to a simple definition removes both double-spiral entries. Afterwards
            // their getters return null, and GetBackTransitionTangentGeometry stops looking for a
            // tangent.
            if (BackTransitionAheadSpiralEntry != null)
                RemoveEntry((int)EntryTag.BackTransitionAheadSpiralEntry, BackTransitionAheadSpiralEntry);

            if (BackTransitionIntermediateElementLengthEntry != null)
                RemoveEntry((int)EntryTag.BackTransitionIntermediateElementLength, BackTransitionIntermediateElementLengthEntry);

            BackTransitionType.Value = TransitionDefinitionType.Simple;
            // Cleared to None so the field does not keep a method from an earlier double-spiral
            // definition.
            m_backTransitionAheadSpiralDefinitionMethod.Value = TransitionDefinitionMethod.None;
            }

         // With any method other than None, a back transition entry is kept. Only the three curve
         // methods also keep a radius entry; the others have any earlier radius removed. For
         // example, switching from CurveLength to a non-curve method keeps the entry and drops the
         // radius.
         if (TransitionDefinitionMethod.None != transitionDefinition.DefinitionMethod)
            {
            //set transition entry
            if (BackTransitionEntry == null)
               AddEntry((int) EntryTag.BackTransitionEntry, transitionDefinition.Entry.ShallowCopy());
            else if (BackTransitionEntry != transitionDefinition.Entry)
               ReplaceEntry((int) EntryTag.BackTransitionEntry, BackTransitionEntry, transitionDefinition.Entry.ShallowCopy());

            //set transition radius if any
            if (transitionDefinition.DefinitionMethod == TransitionDefinitionMethod.CurveDeflection  || 
                transitionDefinition.DefinitionMethod == TransitionDefinitionMethod.CurveLength      ||
                transitionDefinition.DefinitionMethod == TransitionDefinitionMethod.CurveDeltaR        )
               {
               if (BackTransitionRadius == null)
                  AddEntry((int) EntryTag.BackTransitionRadius, transitionDefinition.RadiusEntry.ShallowCopy());
               else if (BackTransitionRadius != transitionDefinition.RadiusEntry)
                  ReplaceEntry((int) EntryTag.BackTransitionRadius, BackTransitionRadius, transitionDefinition.RadiusEntry.ShallowCopy());  
               }
            else
               {
               if (BackTransitionRadius != null)
                  RemoveEntry((int) EntryTag.BackTransitionRadius, BackTransitionRadius);
               }
            }
         else //transition method is 'None', remove entry, radius (if any)
            {
            // Method None removes both the main entry and the radius, so the rule holds no back
            // transition entries apart from any double-spiral ones handled above.
            if (BackTransitionEntry != null)
               RemoveEntry((int) EntryTag.BackTransitionEntry, BackTransitionEntry);
            if (BackTransitionRadius != null)
               RemoveEntry((int) EntryTag.BackTransitionRadius, BackTransitionRadius);   
            }          

         // Written last, after the entries match it, so the method field and the entries agree
         // when the call returns.
         m_backTransitionDefinitionMethod.Value = transitionDefinition.DefinitionMethod;
         }


      /// <summary>
      /// Sets transition definition ahead.
      /// </summary>
      /// <param name="transitionDefinition"></param>
      /// <remarks>
      /// Use this method to set atomically the transition definition method, transition entry and/or radius entry.
      /// </remarks>
      public virtual void SetAheadTransitionDefinition(TransitionDefinition transitionDefinition)
         {
         // Mirrors SetBackTransitionDefinition, but for a double spiral the definition's BackEntry
         // fills the ahead transition's back-spiral tag and its AheadEntry becomes the main ahead
         // transition entry.
         AheadTransitionType.Value = TransitionDefinitionType.Simple;
         AheadTransitionSpiralType.Value = transitionDefinition.SpiralType;
         if (transitionDefinition.IsDoubleSpiral)
            {
            if (AheadTransitionBackSpiralEntry == null)
                AddEntry((int)EntryTag.AheadTransitionBackSpiralEntry, transitionDefinition.BackEntry.ShallowCopy());
            else if (AheadTransitionBackSpiralEntry != transitionDefinition.BackEntry)
                ReplaceEntry((int)EntryTag.AheadTransitionBackSpiralEntry, AheadTransitionBackSpiralEntry, transitionDefinition.BackEntry.ShallowCopy());

            // Uses the same add, replace or keep pattern as the back side, under the ahead
            // intermediate-length tag.
            if (AheadTransitionIntermediateElementLengthEntry == null)
                AddEntry((int)EntryTag.AheadTransitionIntermediateElementLength, transitionDefinition.IntermediateElmentLengthEntry.ShallowCopy());
            else if (AheadTransitionIntermediateElementLengthEntry != transitionDefinition.IntermediateElmentLengthEntry)
                ReplaceEntry((int)EntryTag.AheadTransitionIntermediateElementLength, AheadTransitionIntermediateElementLengthEntry, transitionDefinition.IntermediateElmentLengthEntry.ShallowCopy());

            AheadTransitionType.Value = TransitionDefinitionType.DoubleSpiral;
            m_aheadTransitionBackSpiralDefinitionMethod.Value = transitionDefinition.BackSpiralDefinitionMethod;
            // For a double spiral, the ahead method is set from the definition's ahead
            // spiral method here. It is kept by the final assignment at the end of the
            // method.
            m_aheadTransitionDefinitionMethod.Value = transitionDefinition.AheadSpiralDefinitionMethod;
            }
         else
            {
            // A simple definition removes the ahead double-spiral entries, so
            // AheadTransitionBackSpiralEntry and AheadTransitionIntermediateElementLengthEntry
            // read null afterwards.
            if (AheadTransitionBackSpiralEntry != null)
                RemoveEntry((int)EntryTag.AheadTransitionBackSpiralEntry, AheadTransitionBackSpiralEntry);

            if (AheadTransitionIntermediateElementLengthEntry != null)
                RemoveEntry((int)EntryTag.AheadTransitionIntermediateElementLength, AheadTransitionIntermediateElementLengthEntry);

            AheadTransitionType.Value = TransitionDefinitionType.Simple;
            m_aheadTransitionBackSpiralDefinitionMethod.Value = TransitionDefinitionMethod.None;
            }
            
         // The test uses DefinitionMethod even for a double spiral, although the stored ahead
         // method in that case comes from AheadSpiralDefinitionMethod.
         if (TransitionDefinitionMethod.None != transitionDefinition.DefinitionMethod)
            {
            // A simple definition has only Entry. For a double spiral, the entry nearest the ahead
            // element is AheadEntry, and Entry is not stored on the ahead side.
            Entry aheadEntry = transitionDefinition.IsDoubleSpiral ? transitionDefinition.AheadEntry : transitionDefinition.Entry;
            //set transition entry
            if (AheadTransitionEntry == null)
               AddEntry((int) EntryTag.AheadTransitionEntry, aheadEntry.ShallowCopy());
            else if (AheadTransitionEntry != aheadEntry)
               ReplaceEntry((int) EntryTag.AheadTransitionEntry, AheadTransitionEntry, aheadEntry.ShallowCopy());

            //set transition radius if any
            if (transitionDefinition.DefinitionMethod == TransitionDefinitionMethod.CurveDeflection || 
                transitionDefinition.DefinitionMethod == TransitionDefinitionMethod.CurveLength     ||
                transitionDefinition.DefinitionMethod == TransitionDefinitionMethod.CurveDeltaR        )
               {
               if (AheadTransitionRadius == null)
                  AddEntry((int) EntryTag.AheadTransitionRadius, transitionDefinition.RadiusEntry.ShallowCopy());
               else if (AheadTransitionRadius != transitionDefinition.RadiusEntry)
                  ReplaceEntry((int) EntryTag.AheadTransitionRadius, AheadTransitionRadius, transitionDefinition.RadiusEntry.ShallowCopy());  
               }
            else
               {
               if (AheadTransitionRadius != null)
                  RemoveEntry((int) EntryTag.AheadTransitionRadius, AheadTransitionRadius);
               }
            }
         else //transition method is 'None', remove entry, radius (if any)
            {
            // Method None drops the radius and the main ahead entry. The removal order differs
            // from the back side, but the two removals touch different tags.
            if (AheadTransitionRadius != null)
               RemoveEntry((int) EntryTag.AheadTransitionRadius, AheadTransitionRadius);            
            if (AheadTransitionEntry != null)
               RemoveEntry((int) EntryTag.AheadTransitionEntry, AheadTransitionEntry);
            } 
         
         // This final assignment applies only to a simple transition; a double spiral keeps the value set above.
         if (!transitionDefinition.IsDoubleSpiral)
            m_aheadTransitionDefinitionMethod.Value = transitionDefinition.DefinitionMethod;
         }

      /// <summary>
      ///   Gets the back transition definition.
      /// </summary>
      /// <returns></returns>
      public virtual TransitionDefinition GetBackTransitionDefinition()
         {
         // Starts from a default definition that carries only the spiral type. It is returned
         // unchanged, or used as the base for the double-spiral form, when the back method is
         // None.
         TransitionDefinition backTransition = new TransitionDefinition();
         backTransition.SetSpiralType(BackTransitionSpiralType.Value);

         if (TransitionDefinitionMethod.None != m_backTransitionDefinitionMethod.Value)
            {
            // The three curve methods are rebuilt with the radius entry as well. Every other
            // method is rebuilt from the transition entry alone, which matches what
            // SetBackTransitionDefinition stores for each method.
            if ( m_backTransitionDefinitionMethod.Value == TransitionDefinitionMethod.CurveDeflection || 
                 m_backTransitionDefinitionMethod.Value == TransitionDefinitionMethod.CurveLength     ||
                 m_backTransitionDefinitionMethod.Value == TransitionDefinitionMethod.CurveDeltaR        )
               {
               backTransition = new TransitionDefinition(m_backTransitionDefinitionMethod.Value, BackTransitionEntry, BackTransitionRadius);
               }
            else
               {
               backTransition = new TransitionDefinition(m_backTransitionDefinitionMethod.Value, BackTransitionEntry);
               }
            backTransition.SetSpiralType(BackTransitionSpiralType.Value);
            }
         
         // For a double spiral, the six-argument form receives the back method and entry, the
         // intermediate length, the ahead-spiral method and entry, and false as the last argument.
         // GetAheadTransitionDefinition passes true there, and places the ahead entries in the
         // fourth and fifth positions.
         if (TransitionDefinitionType.Simple != BackTransitionType.Value)
            {       
            TransitionDefinition backTransitionDouble = new TransitionDefinition(backTransition.DefinitionMethod,
                                                                                 BackTransitionEntry,
                                                                                 BackTransitionIntermediateElementLengthEntry,
                                                                                 m_backTransitionAheadSpiralDefinitionMethod.Value,
                                                                                 BackTransitionAheadSpiralEntry,
                                                                                 false);
            backTransitionDouble.SetSpiralType(BackTransitionSpiralType.Value);
            return backTransitionDouble;
            }
         else 
            {
            return backTransition;
            }
         }

      /// <summary>
      /// Gets the ahead transition definition.
      /// </summary>
      /// <returns></returns>
      public virtual TransitionDefinition GetAheadTransitionDefinition()
         {
         // Mirrors GetBackTransitionDefinition using the ahead fields and tags; the default
         // definition is used when the ahead method is None.
         TransitionDefinition aheadTransition = new TransitionDefinition();
         aheadTransition.SetSpiralType(AheadTransitionSpiralType.Value);

         if (TransitionDefinitionMethod.None != m_aheadTransitionDefinitionMethod.Value)
            {
            if ( m_aheadTransitionDefinitionMethod.Value == TransitionDefinitionMethod.CurveDeflection || 
                 m_aheadTransitionDefinitionMethod.Value == TransitionDefinitionMethod.CurveLength     ||
                 m_aheadTransitionDefinitionMethod.Value == TransitionDefinitionMethod.CurveDeltaR        )
               {
               aheadTransition = new TransitionDefinition(m_aheadTransitionDefinitionMethod.Value, AheadTransitionEntry, AheadTransitionRadius);
               }
            else
               {
               aheadTransition = new TransitionDefinition(m_aheadTransitionDefinitionMethod.Value, AheadTransitionEntry);
               }
            aheadTransition.SetSpiralType(AheadTransitionSpiralType.Value);
            }

         if (TransitionDefinitionType.Simple != AheadTransitionType.Value)
            {       
            // The back-spiral method and entry come first and the main ahead method and entry
            // fourth and fifth. This reverses what SetAheadTransitionDefinition stored: BackEntry
            // under the back-spiral tag and AheadEntry under the main tag.
            TransitionDefinition aheadTransitionDouble = new TransitionDefinition(m_aheadTransitionBackSpiralDefinitionMethod.Value,
                                                                                  AheadTransitionBackSpiralEntry,
                                                                                  AheadTransitionIntermediateElementLengthEntry,
                                                                                  aheadTransition.DefinitionMethod,
                                                                                  AheadTransitionEntry,
                                                                                  true);
            aheadTransitionDouble.SetSpiralType(AheadTransitionSpiralType.Value);
            return aheadTransitionDouble;
            }
         else 
            {
            return aheadTransition;
            }
         }

      /// <summary>
      ///   Gets the back transition geometry.
      /// </summary>
      /// <returns></returns>
      public virtual LinearElement GetBackTransitionGeometry()
         {
         // Returns null unless the rebuilt back transition is defined and the target entity is
         // valid. Only then is the target's base geometry handed to the slicing overload.
         if (GetBackTransition().IsDefined && TargetLinearEntity.State == State.Valid)
            return GetBackTransitionGeometry(TargetLinearEntity.BaseGeometry);
         else
            return null;
         }
      
      /// <summary>
      /// Works out the radii on both sides of the back transition and asks the transition link how
      /// many target components it covers. It then takes that many components from the start of the
      /// target complex.
      /// </summary>
      internal virtual LinearElement GetBackTransitionGeometry(LinearElement tgtElement)
         {
         BaseTransitionLink backTransitionLink = GetBackTransition();

         double backRadius = 0;
         double aheadRadius = 0;
         // The back radius stays 0 when the start has infinite radius, when the back element is
         // not a CircularArc (for example a spiral), or when a back taper is defined.
         if (!IsInfiniteRadiusAtStart)
            {
            CircularArc backArc = this.BackLinearElement as CircularArc;
            if ((null != backArc) && (false == GetBackTaper().IsDefined))                  //if the back geometry is spiral there is not back radius, or if there is back taper then no radius
               backRadius = backArc.Radius;
            }

         // The ahead radius is taken from the target's main element found by type; it stays 0 when
         // that element is missing or is not a CircularArc.
         CircularArc targetArc = GetTargetMainElementGeometry(tgtElement, MainElementType) as CircularArc;
         if (targetArc != null)
            aheadRadius = targetArc.Radius;

         int numComponents = backTransitionLink.NumberOfComponents(backRadius, aheadRadius);

         if (0 == numComponents)
            return null;

         // Only a LinearComplex target is sliced; a single-element target returns null even when
         // numComponents is above zero.
         LinearComplex lc = tgtElement as LinearComplex;

         int index = 0;
         if (null != lc)
            {
            LinearElement[] components = lc.GetSubLinearElements();
            index = 0;
            // A leading Line counts as a taper only when a back taper is defined; it is skipped.
            // For example, with [Line, Spiral, Arc, Spiral], a taper defined and numComponents 1,
            // index becomes 1 and the Spiral is returned.
            if (GetBackTaper().IsDefined && components[0] is Line)
               index ++;
            if (1 == numComponents)
               return components[index];
            
            LinearElement[] backComponents = new LinearElement[numComponents];

            int idx = 0;
            // Copies components index through index+numComponents-1. With the example above and
            // numComponents 2, that is components 1 and 2. If the complex has fewer components,
            // the array access throws IndexOutOfRangeException.
            for (int i = index; i < index + numComponents; i++)
               backComponents[idx++] = components[i];

            LinearComplex backTransitionComplex = new LinearComplex(backComponents);

            return backTransitionComplex;
            }
         
         return null;
         }

      /// <summary>
      ///   Gets the ahead transition geometry.
      /// </summary>
      /// <returns></returns>
      public virtual LinearElement GetAheadTransitionGeometry()
         {
         if (GetAheadTransition().IsDefined && TargetLinearEntity.State == State.Valid)
            return GetAheadTransitionGeometry(TargetLinearEntity.BaseGeometry);
         else
            return null;
         }

      /// <summary>
      /// Mirrors the back slicing from the end of the target complex. Here the target's arc radius
      /// is the back radius and the ahead element's arc radius is the ahead radius.
      /// </summary>
      internal virtual LinearElement GetAheadTransitionGeometry(LinearElement tgtElement)
         {
         BaseTransitionLink aheadTransitionLink = GetAheadTransition();
         double backRadius  = 0;
         double aheadRadius = 0; 
         // The ahead radius stays 0 when the end has infinite radius, when the ahead element is
         // not a CircularArc, or when an ahead taper is defined.
         if (!IsInfiniteRadiusAtEnd)
            {
            CircularArc aheadArc = this.AheadLinearElement as CircularArc;
            if ((null != aheadArc) && (false == GetAheadTaper().IsDefined))              //if the ahead geometry is spiral there is not ahead radius, or if there is ahead taper make ahead radius equals to zero
               aheadRadius = aheadArc.Radius;
            }

         CircularArc targetArc = GetTargetMainElementGeometry(tgtElement, MainElementType) as CircularArc;
         if (null != targetArc)
            backRadius = targetArc.Radius;

         int numComponents = aheadTransitionLink.NumberOfComponents(backRadius, aheadRadius);

         if (0 == numComponents)
            return null;

         LinearComplex lc = tgtElement as LinearComplex;
         int index = 0;
         if (null != lc)
            {
            LinearElement[] components = lc.GetSubLinearElements();
            // Starts at the last component and steps back over a trailing taper Line. For example,
            // with five components, a taper and numComponents 2, index is 3, and the loop copies
            // components 2 and 3 in their original order.
            index = components.Length - 1;
            if (GetAheadTaper().IsDefined && components[components.Length - 1] is Line)
               index --;
            if (1 == numComponents)
               return components[index];          
            
            LinearElement[] aheadComponents = new LinearElement[numComponents];

            int idx = 0;
            for (int i = index - numComponents + 1; i <= index; i++)
               aheadComponents[idx++] = components[i];

            LinearComplex aheadTransitionComplex = new LinearComplex(aheadComponents);

            return aheadTransitionComplex;
            }
         
         return null;
         }

      
      /// <summary>
      ///   Gets the MainElement back transition geometry.
      /// </summary>
      /// <returns></returns>
      public virtual LinearElement GetBackTransitionTangentGeometry()
         {
         // Looks for a tangent only when the back intermediate-length entry exists and its value
         // is above zero, which holds only after a double-spiral definition. Every other case
         // returns null.
         if (TargetLinearEntity.State != State.Valid)
            return null;

         LinearElement backSCurve = GetBackTransitionGeometry();
         if (null == backSCurve)
            return null;

         if (null != BackTransitionIntermediateElementLengthEntry && BackTransitionIntermediateElementLengthEntry.Value > 0)
            {
            LinearComplex lc = backSCurve as LinearComplex;
            if (null != lc)
               {
               // Returns the first Line in component order. A single non-complex geometry is
               // returned only if it is itself a Line.
               foreach (LinearElement lcc in lc.GetSubLinearElements())
                  {
                  if (lcc is Line)
                     return lcc;
                  }
               }
            else
               return backSCurve as Line;
            }
            
         return null;
         }

      /// <summary>
      ///   Gets the MainElement ahead transition tangent geometry.
      /// </summary>
      /// <returns></returns>
      public virtual LinearElement GetAheadTransitionTangentGeometry()
         {
         // Mirrors GetBackTransitionTangentGeometry using the ahead geometry and the ahead
         // intermediate-length entry.
         if (TargetLinearEntity.State != State.Valid)
            return null;

         LinearElement aheadSCurve = GetAheadTransitionGeometry();
         if (null == aheadSCurve)
            return null;

         if (null != AheadTransitionIntermediateElementLengthEntry && AheadTransitionIntermediateElementLengthEntry.Value > 0)
            {
            LinearComplex lc = aheadSCurve as LinearComplex;
            if (null != lc)
               {
               foreach (LinearElement lcc in lc.GetSubLinearElements())
                  {
                  if (lcc is Line)
                     return lcc;
                  }
               }
            else
               return aheadSCurve as Line;
            }
            
         return null;
         }

      /// <summary>
      ///   Gets the back transition back element geometry.
      /// </summary>
      /// <returns></returns>
      public virtual LinearElement GetBackTransitionBackElementGeometry()
         {
         if (GetBackTransition().IsDefined && TargetLinearEntity.State == State.Valid)
            return GetBackTransitionBackElementGeometry(TargetLinearEntity.BaseGeometry);
         else
            return null;
         }

      /// <summary>
      /// For a link that is not complex, returns the whole back transition geometry, which may be
      /// null. For a complex link, returns the first component only if it is a Spiral. A geometry
      /// that is not a LinearComplex is returned as it is.
      /// </summary>
      internal LinearElement GetBackTransitionBackElementGeometry(LinearElement tgtElement)
         {
         LinearElement backTransitionGeometry = GetBackTransitionGeometry(tgtElement);
         if (! GetBackTransition().IsComplex)                                                //if not complex then there's no back element defined 
            return backTransitionGeometry;

         LinearComplex lc = backTransitionGeometry as LinearComplex;
         if (null == lc)
            return backTransitionGeometry;

         LinearElement[] lce = lc.GetSubLinearElements();
         if (lce[0] is Spiral)
            return lce[0];
         else
            return null;
         }

      /// <summary>
      ///   Gets the back transition ahead element geometry.
      /// </summary>
      /// <returns></returns>
      public virtual LinearElement GetBackTransitionAheadElementGeometry()
         {
         if (GetBackTransition().IsDefined && TargetLinearEntity.State == State.Valid)
            return GetBackTransitionAheadElementGeometry(TargetLinearEntity.BaseGeometry);
         else
            return null;
         }

      /// <summary>
      /// For a complex back link, returns the last component of the back transition only if it is a
      /// Spiral. A simple link, or a geometry that is not a LinearComplex, yields null.
      /// </summary>
      internal LinearElement GetBackTransitionAheadElementGeometry(LinearElement tgtElement)
         {
         LinearElement backTransitionGeometry = GetBackTransitionGeometry(tgtElement);
         if (GetBackTransition().IsComplex)                                              //if not complex then there's no ahead element defined   
            {
            LinearComplex lc = backTransitionGeometry as LinearComplex;
            if (null == lc)
               return null;

            LinearElement[] lce = lc.GetSubLinearElements();

            if (lce[lce.Length - 1] is Spiral)
               return lce[lce.Length - 1];
            else
               return null;
            }
         else 
            {
            return null;
            }
         }

      /// <summary>
      ///   Gets the ahead transition back element geometry.
      /// </summary>
      /// <returns></returns>
      public virtual LinearElement GetAheadTransitionBackElementGeometry()
         {
         if (GetAheadTransition().IsDefined && TargetLinearEntity.State == State.Valid)
            return GetAheadTransitionBackElementGeometry(TargetLinearEntity.BaseGeometry);
         else
            return null;
         }

      /// <summary>
      /// When the ahead link is complex but the geometry is a single element, that element counts
      /// as the back spiral only if the link's AheadTransitionLink is not defined. It is returned
      /// through "as Spiral", so a non-spiral yields null.
      /// </summary>
      internal LinearElement GetAheadTransitionBackElementGeometry(LinearElement tgtElement)
         {
         LinearElement aheadTransitionGeometry = GetAheadTransitionGeometry(tgtElement);
         BaseTransitionLink aheadTransition = GetAheadTransition();

         if (! aheadTransition.IsComplex)                                           //if not complex then there's no back element defined
            return aheadTransitionGeometry;

         LinearComplex lc = aheadTransitionGeometry as LinearComplex;
         if (null == lc)
            {
            ComplexTransitionLink complexTransitionLink = aheadTransition as ComplexTransitionLink;
            if (! complexTransitionLink.AheadTransitionLink.IsDefined)
               {
               Spiral spiral = aheadTransitionGeometry as Spiral;
               return spiral;
               }
            else
               return null;
            }

         LinearElement[] lce = lc.GetSubLinearElements();
         if (lce[0] is Spiral)
            return lce[0];
         else
            return null;
         }
   
      /// <summary>
      ///   Gets the ahead transition ahead element geometry.
      /// </summary>
      /// <returns></returns>
      public virtual LinearElement GetAheadTransitionAheadElementGeometry()
         {
         if (GetAheadTransition().IsDefined && TargetLinearEntity.State == State.Valid)
            return GetAheadTransitionAheadElementGeometry(TargetLinearEntity.BaseGeometry);
         else
            return null;
         }
      
      /// <summary>
      /// The counterpart of the back-element lookup: a single geometry counts as the ahead spiral
      /// only when AheadTransitionLink is defined. Otherwise the last component of the complex is
      /// returned if it is a Spiral.
      /// </summary>
      internal LinearElement GetAheadTransitionAheadElementGeometry(LinearElement tgtElement)
         {
         LinearElement aheadTransitionGeometry = GetAheadTransitionGeometry(tgtElement);
         BaseTransitionLink aheadTransition = GetAheadTransition();

         if (! aheadTransition.IsComplex)                                      //if not complex then there's no ahead element
            return null;

         LinearComplex lc = aheadTransitionGeometry as LinearComplex;

         ComplexTransitionLink complexTransitionLink = aheadTransition as ComplexTransitionLink;                     
         if ((null == lc)  && (complexTransitionLink.AheadTransitionLink.IsDefined))
            {
            Spiral spiral = aheadTransitionGeometry as Spiral;
            return spiral;
            }
         else if (null == lc)
            return null;
         
         LinearElement[] lce = lc.GetSubLinearElements();
         if (lce[lce.Length - 1] is Spiral)
            return lce[lce.Length - 1];
         else
            return null;
         }

      /// <summary>
      ///   Gets the back S curve.
      /// </summary>
      /// <returns>
      ///   <see cref="LinearComplex"/>
      /// </returns>
      public Bentley.RalmeNo.LinearGeometry.LinearComplex TargetBackSCurve()
         {
         // Returns the back transition geometry only when it is a LinearComplex; "as" yields null
         // for a single spiral or arc. TargetBackSpiral and TargetBackArc filter the same geometry
         // by their own types.
         LinearElement sCurve = GetBackTransitionGeometry();
         if (null != sCurve)
            return sCurve as LinearComplex;

         return null;
         }

      /// <summary>
      ///   Gets the ahead S curve.
      /// </summary>
      /// <returns>
      ///   <see cref="LinearComplex"/>
      /// </returns>
      public LinearComplex TargetAheadSCurve()
         {
         LinearElement sCurve = GetAheadTransitionGeometry();
         if (null != sCurve)
            return sCurve as LinearComplex;

         return null;
         }

      /// <summary>
      ///   Gets the back spiral.
      /// </summary>
      /// <returns>
      ///   <see cref="Spiral"/>
      /// </returns>
      public Spiral TargetBackSpiral()
         {
         // Non-null only when the back transition covers a single component that is a Spiral,
         // because the geometry call returns a new LinearComplex whenever more than one component
         // is taken.
         LinearElement spiral = GetBackTransitionGeometry();
         if (null != spiral)
            return spiral as Spiral;

         return null;  
         }

      /// <summary>
      ///   Gets the ahead spiral.
      /// </summary>
      /// <returns>
      ///   <see cref="Spiral"/>
      /// </returns>
      public Spiral TargetAheadSpiral()
         {
         LinearElement spiral = GetAheadTransitionGeometry();
         if (null != spiral)
            return spiral as Spiral;

         return null;  
         }

      /// <summary>
      ///   Gets the ahead arc.
      /// </summary>
      /// <returns>
      ///   <see cref="CircularArc"/>
      /// </returns>
      public CircularArc TargetAheadArc()
         {
         // Non-null only when the ahead transition geometry is a single CircularArc component.
         LinearElement arc = GetAheadTransitionGeometry();
         if (null != arc)
            return arc as CircularArc;

         return null;
         }

      /// <summary>
      ///   Gets the back arc.
      /// </summary>
      /// <returns>
      ///   <see cref="CircularArc"/>
      /// </returns>
      public CircularArc TargetBackArc()
         {
         LinearElement arc = GetBackTransitionGeometry();
         if (null != arc)
            return arc as CircularArc;

         return null;
         }

      /// <summary>
      ///   Gets the back transition used.
      /// </summary>
      /// <returns>
      ///   <see cref="BaseTransitionLink"/>
      /// </returns>
      public BaseTransitionLink GetBackTransition()
         {
         // Rebuilds the whole definition from the stored entries on each call. The geometry
         // getters call this several times, so each call reflects the current entries.
         return this.GetBackTransitionDefinition().TransitionLink;
         }

      /// <summary>
      ///   Gets the ahead transition used.
      /// </summary>
      /// <returns>
      ///   <see cref="BaseTransitionLink"/>
      /// </returns>
      public BaseTransitionLink GetAheadTransition()
         {
         return this.GetAheadTransitionDefinition().TransitionLink;
         }


      /// <summary>
      ///   Gets the curve regression used in the transition rule. Base class implementation returns null, derived classes should override this function.
      /// </summary>
      /// <returns>
      ///   <see cref="ICurveConstructor"/>
      /// </returns>
      public virtual ICurveConstructor GetCurveGeometryConstructor()
         {
         // Derived rules override this to supply their curve constructor; callers of this
         // implementation receive null.
         return null;
         }

      /// <summary>
      /// Derived rules override these to supply tapers. The base returns a new default Taper on
      /// each call, so callers test IsDefined rather than comparing with null.
      /// </summary>
      internal virtual Taper GetBackTaper()
         {
         return new Taper();
         }

      internal virtual Taper GetAheadTaper()
         {
         return new Taper();
         }

      /// <summary>
      ///   Gets the target curve geometry that BackAndAheadTransitionRule, PIConstrainedRule and ThreeElementsConstrainedRule are generated.
      /// </summary>
      /// 
      /// <returns>
      ///   <see cref="CircularArc"/>
      /// </returns>
      public virtual CircularArc GetTargetCurveGeometry()
         {
         // Always searches for a CircularArc, whatever MainElementType a derived rule reports. The
         // internal overload below uses MainElementType instead.
         LinearElement element = TargetLinearEntity.BaseGeometry;

         return GetTargetMainElementGeometry(element, typeof(CircularArc)) as CircularArc;
         }

      internal LinearElement GetTargetMainElementGeometry()
         {
         LinearElement element = TargetLinearEntity.BaseGeometry;
         return GetTargetMainElementGeometry (element, MainElementType);
         }
      
      /// <summary>
      /// Finds the target's main element by exact runtime type. A complex back link returns the
      /// first component of that type. Otherwise the search skips one leading taper component and
      /// the back transition's first CircularArc before matching.
      /// </summary>
      private LinearElement GetTargetMainElementGeometry(LinearElement tgtElement, Type typeOfElement)
         {
         BaseTransitionLink backTransitionLink = GetBackTransition();
         if (backTransitionLink.IsComplex)
            {
            LinearComplex lc1 = tgtElement as LinearComplex;
            if (null != lc1)
               {
               foreach (LinearElement componentElement in lc1.GetSubLinearElements())
                  {
                  if (componentElement.GetType() == typeOfElement)
                     return componentElement;
                  }
               }
            }

         // A target that is not a LinearComplex is returned only when its own runtime type matches
         // exactly; otherwise the result is null.
         LinearComplex lc = tgtElement as LinearComplex;
         if (null == lc)
            {
            if (tgtElement.GetType() != typeOfElement)
               return null;
            else
               return tgtElement;
            }
         
         LinearElement[] linearElements = lc.GetSubLinearElements();
         bool isCurve = backTransitionLink.IsCurve && backTransitionLink.IsDefined;
         // The taper check reads the entity's base geometry, not tgtElement, so it follows the
         // entity even when a different element is passed in.
         bool isTaper = (null != GetBackTaperGeometry());
         // Example: [Line taper, Arc, Spiral, Arc] with a defined curve back link, searching for
         // CircularArc. The Line is skipped as the taper, the first Arc clears isCurve, the Spiral
         // does not match, and the second Arc is returned. While isCurve is true, no element
         // matches, so a match before the first arc is passed over.
         foreach (LinearElement subElem in linearElements)
            {
            if (isTaper)
               isTaper = false;
            else if ((subElem.GetType() == typeof(CircularArc)) && isCurve)
               isCurve = false;
            else if (subElem.GetType() == typeOfElement && (false == isCurve))
               return subElem;
            }

         return null;
         }

      /// <summary>
      ///   Gets the main element back taper geometry.
      /// </summary>
      /// <returns>
      ///   <see cref="Line"/>
      /// </returns>
      public LinearElement GetBackTaperGeometry()
         {
         // Returns the first component as a Line only when a back taper is defined, the target is
         // valid and the target complex has at least two components. A first component that is not
         // a Line yields null.
         if (GetBackTaper().IsDefined && TargetLinearEntity.State == State.Valid)
            {
            LinearComplex lc = TargetLinearEntity.BaseGeometry as LinearComplex;
            if (null != lc)
               {
               if (lc.GetSubLinearElements().Length <= 1)
                  return null;               
               return lc.GetSubLinearElements()[0] as Line;
               }
            }

         return null;
         }

      }
   }
