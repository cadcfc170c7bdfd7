/*
 * Keeps copied sign assemblies consistent after the COPY command. The constructor subscribes to
 * command and object-append events. WillStart records the command name, and ObjectAppended
 * collects ids appended while that name is COPY. CommandEnded, also wired to failed and cancelled
 * commands, sorts those ids into panel groups, posts, connector lines and note labels held in
 * shared static lists. It gives each copied group and post a new assembly name in its xrecords,
 * relinks copied labels, and erases the copied connector lines, rebuilding connectors where a
 * paired assembly had one. It then deletes unmatched labels, rotates copied blocks to their
 * alignment and clears the lists.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.Geometry;
using Common;
namespace BelneVel
{
	internal class CopyEvent
	{
		internal CopyEvent()
		{
			try
			{
				// Each handler is removed before it is added, so constructing this class again
				// does not attach it a second time; every event below uses the same pattern.
				Active.Database.ObjectAppended += (ObjectEventHandler)PeltelinSigns.DoNothing;
				Active.Database.ObjectAppended -= ObjectAppended;
				Active.Database.ObjectAppended += ObjectAppended;
				Active.Database.ObjectAppended -= (ObjectEventHandler)PeltelinSigns.DoNothing;
				Active.Document.CommandWillStart += (CommandEventHandler)PeltelinSigns.DoNothing;
				Active.Document.CommandWillStart -= WillStart;
				Active.Document.CommandWillStart += WillStart;
				Active.Document.CommandWillStart -= (CommandEventHandler)PeltelinSigns.DoNothing;
				Active.Document.CommandEnded += (CommandEventHandler)PeltelinSigns.DoNothing;
				Active.Document.CommandEnded -= CommandEnded;
				Active.Document.CommandEnded += CommandEnded;
				Active.Document.CommandEnded -= (CommandEventHandler)PeltelinSigns.DoNothing;
				// Failed and cancelled commands run the same CommandEnded handler, so ids
				// collected during a COPY are processed and cleared however the command stops.
				Active.Document.CommandFailed += (CommandEventHandler)PeltelinSigns.DoNothing;
				Active.Document.CommandFailed -= CommandEnded;
				Active.Document.CommandFailed += CommandEnded;
				Active.Document.CommandFailed -= (CommandEventHandler)PeltelinSigns.DoNothing;
				Active.Document.CommandCancelled += (CommandEventHandler)PeltelinSigns.DoNothing;
				Active.Document.CommandCancelled -= CommandEnded;
				Active.Document.CommandCancelled += CommandEnded;
				Active.Document.CommandCancelled -= (CommandEventHandler)PeltelinSigns.DoNothing;
			}
			catch (Exception ex)
			{
				LogUtility.Log("CopyEvents - CopyEvent: " + ex.Message);
			}
		}
		internal void WillStart(object sender, CommandEventArgs e)
		{
			// GlobalCommandName is the untranslated command name, so the COPY comparisons do not
			// depend on the interface language.
			eventName = e.GlobalCommandName;
		}
		internal void CommandEnded(object sender, CommandEventArgs e)
		{
			try
			{
				if (eventName != "COPY")
					return;
				// Clearing the name before any work stops ObjectAppended from recording objects
				// created by this handler, such as rebuilt connectors, or by later commands.
				eventName = string.Empty;
				using Transaction tr = Active.Database.TransactionManager.StartTransaction();
				// asmNames maps a source assembly name to the new names given to its copied panel
				// groups, in assignment order; grpIds maps each new group name to its panel
				// inserts for the rotation step.
				Dictionary<string, List<string>> asmNames = new Dictionary<string, List<string>>();
				Dictionary<string, List<ObjectId>> grpIds = new Dictionary<string, List<ObjectId>>();
				// Copied objects are sorted by DXF type. Inserts count only if they carry a Post
				// record, lines only if they carry a Connector record, and note labels only if they
				// carry a Sign record.
				foreach (ObjectId id in copyIds)
				{
					if (id.ObjectClass.DxfName == "GROUP")
					{
						// The group is queued in the shared panelIds only if it holds a panel
						// insert whose assembly name differs from the group name.
						AddGroupIds(panelIds, id);
					}
					else if (id.ObjectClass.DxfName == "INSERT")
					{
						if (!PeltelinSigns.ContainsXrecord(id, "Post"))
							continue;
						postIds.Add(id);
					}
					else if (id.ObjectClass.DxfName == "LINE")
					{
						if (!PeltelinSigns.ContainsXrecord(id, "Connector"))
							continue;
						connectorIds.Add(id);
					}
					else if (id.ObjectClass.DxfName == "AECC_GENERAL_NOTE_LABEL")
					{
						if (!PeltelinSigns.ContainsXrecord(id, "Sign"))
							continue;
						labelIds.Add(id);
					}
				}
				// AddGroupIds can add one group once per matching panel, so duplicates are dropped
				// before null, invalid and erased ids are filtered out.
				panelIds = panelIds.Distinct().ToList();
				postIds = postIds.Distinct().ToList();
				connectorIds = connectorIds.Distinct().ToList();
				labelIds = labelIds.Distinct().ToList();
				panelIds.RemoveAll(x => !(!x.IsNull && x.IsValid && !x.IsErased) || x.IsEffectivelyErased);
				postIds.RemoveAll(x => !(!x.IsNull && x.IsValid && !x.IsErased) || x.IsEffectivelyErased);
				connectorIds.RemoveAll(x => !(!x.IsNull && x.IsValid && !x.IsErased) || x.IsEffectivelyErased);
				labelIds.RemoveAll(x => !(!x.IsNull && x.IsValid && !x.IsErased) || x.IsEffectivelyErased);
				List<ObjectId> erase = new List<ObjectId>();
				Dictionary<string, string> connAsmNames = new Dictionary<string, string>();
				// Records the post assembly and layer of each copied connector line, then erases
				// the line; connectors are rebuilt later for posts paired with a copied group.
				foreach (ObjectId id in connectorIds)
					AddConnectorAssemblyName(ref connAsmNames, id);
				foreach (ObjectId id in panelIds)
				{
					string grpName = GetGroupName(id);
					List<ObjectId> ids = GetGroupEntities(id);
					string newGrpName = string.Empty;
					string oldAsmName = string.Empty;
					foreach (ObjectId pid in ids)
					{
						// The new name is chosen at the first panel whose assembly differs from
						// the group name and reused for the rest of the group; oldAsmName ends as
						// the assembly read from the last panel insert.
						UpdatePanelGrpName(pid, ref newGrpName, grpName, ref oldAsmName);
						if (PeltelinSigns.ContainsXrecord(pid, "Panel"))
						{
							string pPos = PeltelinSigns.GetPanelPositionXrecord(pid);
							ObjectId lid = ObjectId.Null;
							// A label matches when its sign is a panel of the same source assembly
							// at the same position; it is relinked to this panel and removed from
							// labelIds so no other panel can claim it.
							foreach (ObjectId llid in labelIds)
							{
								ObjectId sid = PeltelinSigns.GetLabelSign(llid);
								if (PeltelinSigns.ContainsXrecord(sid, "Panel"))
								{
									string sAsmName = PeltelinSigns.GetPanelAssemblyNameXrecord(sid);
									if (sAsmName != oldAsmName)
										continue;
									string sPos = PeltelinSigns.GetPanelPositionXrecord(sid);
									if (sPos != pPos)
										continue;
									SetLabelSignXrecord(llid, pid);
									lid = llid;
									break;
								}
							}
							if (!lid.IsNull && labelIds.Contains(lid))
								labelIds.Remove(lid);
							if (grpIds.ContainsKey(newGrpName))
								grpIds[newGrpName].Add(pid);
							else
								grpIds.Add(newGrpName, new List<ObjectId> { pid });
						}
					}
					// A group in which no panel was renamed keeps its name and is not recorded in
					// asmNames.
					if (string.IsNullOrWhiteSpace(newGrpName))
						continue;
					SetGroupName(id, newGrpName);
					erase.Add(id);
					if (asmNames.ContainsKey(oldAsmName))
						asmNames[oldAsmName].Add(newGrpName);
					else
						asmNames.Add(oldAsmName, new List<string> { newGrpName });
				}
				foreach (ObjectId id in postIds)
				{
					bool addConn = false;
					// Read before UpdatePostGrpName rewrites the Post record, so labels are
					// matched against the source assembly name.
					string pAsmName = PeltelinSigns.GetPostAssemblyNameXrecord(id);
					string newGrpName = string.Empty;
					UpdatePostGrpName(id, connAsmNames, asmNames, ref newGrpName, ref addConn);
					ObjectId lid = ObjectId.Null;
					foreach (ObjectId llid in labelIds)
					{
						ObjectId sid = PeltelinSigns.GetLabelSign(llid);
						if (PeltelinSigns.ContainsXrecord(sid, "Post"))
						{
							string sAsmName = PeltelinSigns.GetPostAssemblyNameXrecord(sid);
							if (sAsmName != pAsmName)
								continue;
							SetLabelSignXrecord(llid, id);
							lid = llid;
							break;
						}
					}
					if (!lid.IsNull && labelIds.Contains(lid))
						labelIds.Remove(lid);
					// Set only when the post took a name from a copied panel group whose source
					// assembly had a copied connector.
					if (addConn)
						Connector.AddConnector(newGrpName);
				}
				// Labels not matched to any copied panel or post are deleted.
				foreach (ObjectId id in labelIds)
					PeltelinSigns.RemoveEnt(id);
				foreach (KeyValuePair<string, List<ObjectId>> grp in grpIds)
				{
					// Only the first insert of a group is checked for an Alignment record. The
					// whole group turns about its center by the alignment angle there minus that
					// block's angle, e.g. 1.2 and 0.5 give a 0.7 rotation.
					if (!PeltelinSigns.ContainsXrecord(grp.Value[0], "Alignment"))
						continue;
					TypedValue[] alignmentValues = PeltelinSigns.GetXrecordValues(grp.Value[0], "Alignment");
					// The first Alignment value is the alignment handle as hex text, e.g. "1A3"
					// parses to 419.
					Handle handle = new Handle(Convert.ToInt64(alignmentValues[0].Value.ToString(), 16));
					ObjectId alignmentId = ObjectId.Null;
					Active.Database.TryGetObjectId(handle, out alignmentId);
					if (alignmentId.IsNull || !alignmentId.IsValid || alignmentId.IsErased || alignmentId.IsEffectivelyErased)
						continue;
					Point3d grpPt = PeltelinSigns.GetCenterPoint(grp.Value);
					double angle = PeltelinSigns.GetAlignAngle(alignmentId, true, grpPt);
					double blockAngle = PlacementGuide.GetBlockAngle(grp.Value[0]);
					PeltelinSigns.RotateBlocks(grp.Value, grpPt, angle - blockAngle);
				}
				// Posts are rotated one by one about their own center, passing false to
				// GetAlignAngle where groups passed true.
				foreach (ObjectId id in postIds)
				{
					if (!PeltelinSigns.ContainsXrecord(id, "Alignment"))
						continue;
					TypedValue[] alignmentValues = PeltelinSigns.GetXrecordValues(id, "Alignment");
					Handle handle = new Handle(Convert.ToInt64(alignmentValues[0].Value.ToString(), 16));
					ObjectId alignmentId = ObjectId.Null;
					Active.Database.TryGetObjectId(handle, out alignmentId);
					if (alignmentId.IsNull || !alignmentId.IsValid || alignmentId.IsErased || alignmentId.IsEffectivelyErased)
						continue;
					Point3d pt = PeltelinSigns.GetCenterPoint(id);
					double angle = PeltelinSigns.GetAlignAngle(alignmentId, false, pt);
					double blockAngle = PlacementGuide.GetBlockAngle(id);
					PeltelinSigns.RotateBlocks(id, pt, angle - blockAngle);
				}
				tr.Commit();
				Active.Editor.Regen();
			}
			catch (Exception ex)
			{
				LogUtility.Log("CopyEvents - CommandEnded: " + ex.Message);
			}
			finally
			{
				// The shared lists are emptied whether or not processing succeeded, so the next
				// COPY starts from nothing.
				panelIds.Clear();
				postIds.Clear();
				connectorIds.Clear();
				labelIds.Clear();
				copyIds.Clear();
			}
		}
		internal void ObjectAppended(object o, ObjectEventArgs e)
		{
			try
			{
				// Objects re-appended by an undo are not treated as copies.
				if (e.DBObject.IsUndoing)
					return;
				if (eventName != "COPY")
					return;
				copyIds.Add(e.DBObject.ObjectId);
			}
			catch (Exception ex)
			{
				LogUtility.Log("CopyEvents - ObjectAppended: " + ex.Message);
			}
		}
		/// <summary>
		/// The group id goes into the static panelIds once for every panel insert whose panel
		/// assembly name differs from the group's name.
		/// </summary>
		internal static void AddGroupIds(List<ObjectId> blockIds, ObjectId groupId)
		{
			try
			{
				using Transaction tr = Active.Database.TransactionManager.StartOpenCloseTransaction();
				Group grp = (Autodesk.AutoCAD.DatabaseServices.Group)tr.GetObject(groupId, OpenMode.ForRead);
				List<ObjectId> ids = grp.GetAllEntityIds().ToList();
				foreach (ObjectId id in ids)
				{
					if (id.ObjectClass.DxfName != "INSERT")
						continue;
					if (!PeltelinSigns.ContainsXrecord(id, "Panel"))
						continue;
					string asmName = PeltelinSigns.GetPanelAssemblyNameXrecord(id);
					if (asmName == grp.Name)
						continue;
					panelIds.Add(groupId);
				}
				tr.Commit();
			}
			catch (Exception ex)
			{
				LogUtility.Log("CopyEvents - AddGroupIds: " + ex.Message);
			}
		}
		/// <summary>
		/// Reads the copied line's Connector record; when its first value is blank, the second is a
		/// hex handle of a post block, whose assembly name is mapped to the line's layer. The first
		/// line seen for an assembly keeps its entry.
		/// </summary>
		private static void AddConnectorAssemblyName(ref Dictionary<string, string> connectorAssemblies, ObjectId connectorId)
		{
			try
			{
				using Transaction tr = Active.Database.TransactionManager.StartOpenCloseTransaction();
				Line connector = (Autodesk.AutoCAD.DatabaseServices.Line)tr.GetObject(connectorId, OpenMode.ForWrite);
				ObjectId dictId = connector.ExtensionDictionary;
				if (!dictId.IsNull)
				{
					DBDictionary dict = (Autodesk.AutoCAD.DatabaseServices.DBDictionary)tr.GetObject(dictId, OpenMode.ForWrite);
					if (dict.Contains("Connector"))
					{
						Xrecord xrec = (Autodesk.AutoCAD.DatabaseServices.Xrecord)tr.GetObject(dict.GetAt("Connector"), OpenMode.ForRead);
						TypedValue[] values = xrec.Data.AsArray();
						if (string.IsNullOrWhiteSpace(values[0].Value.ToString()))
						{
							Handle handle = new Handle(Convert.ToInt64(values[1].Value.ToString(), 16));
							ObjectId blockId = ObjectId.Null;
							Active.Database.TryGetObjectId(handle, out blockId);
							string asmName = PeltelinSigns.GetPostAssemblyNameXrecord(blockId);
							if (!connectorAssemblies.ContainsKey(asmName))
								connectorAssemblies.Add(asmName, connector.Layer);
						}
					}
				}
				// The line is erased whether or not its assembly was recorded.
				connector.Erase();
				tr.Commit();
			}
			catch (Exception ex)
			{
				LogUtility.Log("CopyEvents - AddConnectorAssemblyName: " + ex.Message);
			}
		}
		/// <summary>
		/// For a panel insert whose assembly differs from the group name, newGrpName is set from
		/// the next assembly name if still blank. The name is written to the Panel record and any
		/// PostCombined record, and the Connector record is dropped. oldAssemblyName is set even
		/// when no rename happens.
		/// </summary>
		private static void UpdatePanelGrpName(ObjectId blockId, ref string newGrpName, string oldGrpName, ref string oldAssemblyName)
		{
			try
			{
				if (blockId.ObjectClass.DxfName != "INSERT")
					return;
				if (!PeltelinSigns.ContainsXrecord(blockId, "Panel"))
					return;
				oldAssemblyName = PeltelinSigns.GetPanelAssemblyNameXrecord(blockId);
				if (oldAssemblyName == oldGrpName)
					return;
				if (string.IsNullOrWhiteSpace(newGrpName))
					newGrpName = PeltelinSigns.GetNextAssemblyName(oldAssemblyName);
				PeltelinSigns.SetPanelAssemblyNameXrecord(blockId, newGrpName);
				if (PeltelinSigns.ContainsXrecord(blockId, "PostCombined"))
					PeltelinSigns.SetPostCombinedAssemblyNameXrecord(blockId, newGrpName);
				PeltelinSigns.RemoveXrecord(blockId, "Connector");
			}
			catch (Exception ex)
			{
				LogUtility.Log("CopyEvents - UpdatePanelGrpName: " + ex.Message);
			}
		}
		/// <summary>
		/// Pairs a post with the copied panel groups of its source assembly by consuming their new
		/// names in order: with asmNames["A"] = [N1, N2], the first post of A takes N1 and the
		/// second N2. Once the list runs out, or if A has no copied group, a fresh next name is
		/// used.
		/// </summary>
		private static void UpdatePostGrpName(ObjectId postId, Dictionary<string, string> connectorAssemblies, Dictionary<string, List<string>> asmNames, ref string newGrpName, ref bool addConnector)
		{
			try
			{
				if (!PeltelinSigns.ContainsXrecord(postId, "Post"))
					return;
				string oldAsmName = PeltelinSigns.GetPostAssemblyNameXrecord(postId);
				addConnector = false;
				if (asmNames.ContainsKey(oldAsmName))
				{
					List<string> names = asmNames[oldAsmName];
					newGrpName = names.First();
					names.Remove(newGrpName);
					if (names.Count == 0)
						asmNames.Remove(oldAsmName);
					else
						asmNames[oldAsmName] = names;
					if (connectorAssemblies.ContainsKey(oldAsmName))
						addConnector = true;
				}
				else
					newGrpName = PeltelinSigns.GetNextAssemblyName(oldAsmName);
				SetPostAssemblyNameXrecord(postId, newGrpName);
				PeltelinSigns.RemoveXrecord(postId, "Connector");
			}
			catch (Exception ex)
			{
				LogUtility.Log("CopyEvents - UpdatePostGrpName: " + ex.Message);
			}
		}
		/// <summary>
		/// Returns an empty string if the group cannot be opened.
		/// </summary>
		internal static string GetGroupName(ObjectId id)
		{
			try
			{
				using Transaction tr = Active.Database.TransactionManager.StartOpenCloseTransaction();
				Group grp = (Autodesk.AutoCAD.DatabaseServices.Group)tr.GetObject(id, OpenMode.ForRead);
				string name = grp.Name;
				tr.Commit();
				return name;
			}
			catch (Exception ex)
			{
				LogUtility.Log("Commons - GetGroupName: " + ex.Message);
			}
			return string.Empty;
		}
		/// <summary>
		/// Returns null if the group cannot be opened.
		/// </summary>
		internal static List<ObjectId> GetGroupEntities(ObjectId id)
		{
			try
			{
				using Transaction tr = Active.Database.TransactionManager.StartOpenCloseTransaction();
				Group grp = (Autodesk.AutoCAD.DatabaseServices.Group)tr.GetObject(id, OpenMode.ForRead);
				List<ObjectId> ids = grp.GetAllEntityIds().ToList();
				tr.Commit();
				return ids;
			}
			catch (Exception ex)
			{
				LogUtility.Log("Commons - GetGroupEntities: " + ex.Message);
			}
			return null;
		}
		internal static void SetGroupName(ObjectId id, string name)
		{
			try
			{
				using Transaction tr = Active.Database.TransactionManager.StartOpenCloseTransaction();
				Group grp = (Autodesk.AutoCAD.DatabaseServices.Group)tr.GetObject(id, OpenMode.ForWrite);
				// The description is set to the same text as the name.
				grp.Name = name;
				grp.Description = name;
				tr.Commit();
			}
			catch (Exception ex)
			{
				LogUtility.Log("Commons - SetGroupName: " + ex.Message);
			}
		}
		internal static void SetPostAssemblyNameXrecord(ObjectId id, string assemblyName)
		{
			try
			{
				TypedValue[] postValues = PeltelinSigns.GetXrecordValues(id, "Post");
				// Only the first value of the Post record, the assembly name, is replaced; the
				// other values are written back unchanged.
				postValues[0] = new TypedValue((int)DxfCode.Text, assemblyName);
				PeltelinSigns.AddXrecord(id, "Post", postValues);
			}
			catch (Exception ex)
			{
				LogUtility.Log("Commons - SetPostAssemblyNameXrecord: " + ex.Message);
			}
		}
		internal static void SetLabelSignXrecord(ObjectId labelId, ObjectId signId)
		{
			try
			{
				TypedValue[] labelValues = PeltelinSigns.GetXrecordValues(labelId, "Sign");
				Handle handle = PeltelinSigns.GetHandle(signId);
				// The first value of the label's Sign record becomes the handle of the panel or
				// post it now points to.
				labelValues[0] = new TypedValue((int)DxfCode.Handle, handle);
				PeltelinSigns.AddXrecord(labelId, "Sign", labelValues);
			}
			catch (Exception ex)
			{
				LogUtility.Log("Commons - SetLabelSignXrecord: " + ex.Message);
			}
		}
		/// <summary>
		/// Static, so WillStart, ObjectAppended and CommandEnded share these values across all
		/// instances; copyIds fills during a COPY and the other lists are built and cleared inside
		/// CommandEnded.
		/// </summary>
		internal static string eventName = string.Empty;
		internal static List<ObjectId> copyIds = new List<ObjectId>();
		internal static List<ObjectId> panelIds = new List<ObjectId>();
		internal static List<ObjectId> postIds = new List<ObjectId>();
		internal static List<ObjectId> connectorIds = new List<ObjectId>();
		internal static List<ObjectId> labelIds = new List<ObjectId>();
	}
}
