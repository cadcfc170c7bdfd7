using System;
using System.Collections.Generic;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.Civil.DatabaseServices;

namespace BelneVel
{
	/// <summary>
	/// Migrates sign data stored on model-space entities in older drawings into
	/// extension-dictionary Xrecords.
	/// </summary>
	internal static class Upgrade
	{
		/**************************************/
		/* INTERNAL METHOD(S)(INMETH)
		/**************************************/

		/// <summary>
		/// Upgrades old xdata to new xdata.
		/// </summary>
		internal static void Upgrade2016()
		{
			// Each stage catches its own errors, so one bad entity does not stop the others from
			// being upgraded.
			try
			{
				// Get Ids.
				List<ObjectId> blockIds = new List<ObjectId>();
				List<ObjectId> lineIds = new List<ObjectId>();
				List<ObjectId> labelIds = new List<ObjectId>();
				// The ids are collected in one read transaction before any entity is modified, so
				// the model-space iteration never runs while objects are being changed.
				GetIds(ref blockIds, ref lineIds, ref labelIds);

				// Upgrade blocks.
				foreach (ObjectId blockRefId in blockIds) UpgradeBlock(blockRefId);

				// Upgrade lines.
				foreach (ObjectId lineId in lineIds) UpgradeLineConnector(lineId);

				// Upgrade labels.
				foreach (ObjectId labelId in labelIds) UpgradeSign(labelId);
			}
			catch (Exception ex)
			{
				Common.LogUtility.Log("Upgrade - Upgrade2016: " + ex.Message);
			}
		}

		/// <summary>
		/// Upgrades old xdata to new xdata on a block.
		/// </summary>
		/// <param name="id"></param>
		internal static void UpgradeBlock(ObjectId id)
		{
			try
			{
				string xdata = GetXData(id);
				if (string.IsNullOrWhiteSpace(xdata))
				{
					UpgradeBlockAlignment(id);
					UpgradeBlockConnector(id);
					return;
				}
				// The stored fields are joined by ";;". For example, "55;;C;;..." splits so that
				// index 0 is "55".
				string[] xdata_parsed = xdata.Split([";;"], StringSplitOptions.None);

				// Panel data must have at least 16 fields and "panel" at index 15. Post data needs
				// "post" at index 11. Anything else is left as it is.
				if (xdata_parsed.Length > 15 && xdata_parsed[15].ToLower() == "panel")
				{
					int value = 0;
					// A numeric first field selects the older panel layout. Any other value
					// selects the newer layout.
					bool parse = int.TryParse(xdata_parsed[0], out value);
					if (parse)
						Upgrade2016PanelXData(id, xdata_parsed);
					else
						Upgrade2017PanelXData(id, xdata_parsed);

					// The old string is cleared only after the Xrecord has been written. Because
					// the converters swallow their own errors, it is cleared only when a Panel
					// Xrecord is there afterwards.
					if (PeltelinSigns.ContainsXrecord(id, "Panel"))
						ClearXData(id);
				}
				else if (xdata_parsed.Length > 11 && xdata_parsed[11].ToLower() == "post")
				{
					// Post data has the same layout in both older formats, so a single converter
					// handles both.
					Upgrade2016_2017PostXData(id, xdata_parsed);

					ClearXData(id);
				}

				// These two steps run for every block, including blocks that had no old string
				// data.
				UpgradeBlockAlignment(id);
				UpgradeBlockConnector(id);
			}
			catch (Exception ex)
			{
				Common.LogUtility.Log("Upgrade - Upgrade2016Block: " + ex.Message);
			}
		}

		/// <summary>
		/// Converts 2016 panel xdata into 2017 xrecord.
		/// </summary>
		/// <param name="id"></param>
		/// <param name="xdata_parsed"></param>
		internal static void Upgrade2016PanelXData(ObjectId id, string[] xdata_parsed)
		{
			try
			{
				// 0 = Speed
				// 1 = Series
				// 2 = Height
				// 3 = Width
				// 4 = SignState
				// 5 = UnitState
				// 6 = Rotation
				// 7 = Offset
				// 8 = Station
				// 9 = Horizontal X-Ax
				// 10 = Horizontal Y-Ax
				// 11 = Vertical X-Ax
				// 12 = Vertical Y-Ax
				// 13 = Text 
				// 14 = Type
				// 15 = **Key**
				// 16 = BlockReference
				// 17 = ID

				string roadwayType = string.Empty;
				// A code of "1", "2" or "3" maps to a roadway type. Anything else, including an
				// empty field, becomes "Minimum".
				if (xdata_parsed[0] == "1")
					roadwayType = "Conventional";
				else if (xdata_parsed[0] == "2")
					roadwayType = "Expressway";
				else if (xdata_parsed[0] == "3")
					roadwayType = "Freeway";
				else
					roadwayType = "Minimum";

				// The text is expected as a flag character, one skipped character, then two
				// integers separated by '-'. For example, "F:12-3" gives stationing, horz 12 and
				// vert 3.
				string text = xdata_parsed[13];
				bool locationType = true; // True == stationing, False == northings

				// Throws on an empty string. The catch below logs the error and no Xrecord is
				// written.
				if (text[0] == 'F')
					locationType = true; // True == stationing, False == northings
				else
					locationType = false;

				// Throws if there is no '-' or if a part is not an integer, so a malformed value
				// produces no Panel record.
				text = text.Substring(2);
				int horz = int.Parse(text.Substring(0, text.IndexOf('-')));
				text = text.Substring(text.IndexOf('-') + 1);
				int vert = int.Parse(text);

				ResultBuffer xdata_parsed1 = new ResultBuffer();
				// The order of fields here defines the Panel record layout, and it must match the
				// layout written by the newer converter.
				xdata_parsed1.Add(new TypedValue((int)DxfCode.Text, xdata_parsed[14]));
				xdata_parsed1.Add(new TypedValue((int)DxfCode.Text, roadwayType));
				xdata_parsed1.Add(new TypedValue((int)DxfCode.Text, xdata_parsed[1]));
				xdata_parsed1.Add(new TypedValue((int)DxfCode.Text, xdata_parsed[2]));
				xdata_parsed1.Add(new TypedValue((int)DxfCode.Text, xdata_parsed[3]));
				xdata_parsed1.Add(new TypedValue((int)DxfCode.Text, xdata_parsed[4]));
				xdata_parsed1.Add(new TypedValue((int)DxfCode.Text, xdata_parsed[5]));
				xdata_parsed1.Add(new TypedValue((int)DxfCode.Bool, locationType));
				xdata_parsed1.Add(new TypedValue((int)DxfCode.Int32, horz));
				xdata_parsed1.Add(new TypedValue((int)DxfCode.Int32, vert));
				long handle = 0;
				// An id that cannot be parsed is stored as 0 rather than failing the conversion.
				long.TryParse(xdata_parsed[17], out handle);
				xdata_parsed1.Add(new TypedValue((int)DxfCode.Int64, handle));

				PeltelinSigns.AddXrecord(id, "Panel", xdata_parsed1);
			}
			catch (Exception ex)
			{
				Common.LogUtility.Log("Upgrade - Upgrade2016PanelXData: " + ex.Message);
			}
		}

		/// <summary>
		/// Upgrades 2016 & 2017 post xdata.
		/// </summary>
		/// <param name="id"></param>
		/// <param name="xdata_parsed"></param>
		internal static void Upgrade2016_2017PostXData(ObjectId id, string[] xdata_parsed)
		{
			try
			{
				// 0 = Type,
				// 1 = Size1,
				// 2 = Size2,
				// 3 = Thickness,
				// 4 = Weight,
				// 5 = Length,
				// 6 = Spacing,
				// 7 = Station,
				// 8 = Offset,
				// 9 = Rotation,
				// 10 = Family,
				// 11 = **Key**,
				// 12 = ID

				ResultBuffer xdata_parsed1 = new ResultBuffer();
				// The record order is type, family, size1, size2, thickness, weight, length,
				// handle, which differs from the source indices. The type slot takes index 0.
				xdata_parsed1.Add(new TypedValue((int)DxfCode.Text, xdata_parsed[0])); // type
				xdata_parsed1.Add(new TypedValue((int)DxfCode.Text, xdata_parsed[10])); // family
				xdata_parsed1.Add(new TypedValue((int)DxfCode.Text, xdata_parsed[1])); // size1
				xdata_parsed1.Add(new TypedValue((int)DxfCode.Text, xdata_parsed[2])); // size2
				xdata_parsed1.Add(new TypedValue((int)DxfCode.Text, xdata_parsed[3])); // thickness
				xdata_parsed1.Add(new TypedValue((int)DxfCode.Text, xdata_parsed[4])); // weight
				xdata_parsed1.Add(new TypedValue((int)DxfCode.Text, xdata_parsed[5])); // length
				long handle = 0;
				// An unparsable id is stored as 0.
				long.TryParse(xdata_parsed[12], out handle);
				xdata_parsed1.Add(new TypedValue((int)DxfCode.Int64, handle));

				PeltelinSigns.AddXrecord(id, "Post", xdata_parsed1);
			}
			catch (Exception ex)
			{
				Common.LogUtility.Log("Upgrade - Upgrade2016_2017PostXData: " + ex.Message);
			}
		}

		/// <summary>
		/// Upgrade block alignment creation.
		/// </summary>
		/// <param name="id"></param>
		internal static void UpgradeBlockAlignment(ObjectId id)
		{
			try
			{
				// Every early exit still commits, so the open-close transaction ends the same way
				// on each path.
				using (Transaction tr = Active.Database.TransactionManager.StartOpenCloseTransaction())
				{
					// Get block reference.
					BlockReference blkRef = (BlockReference)tr.GetObject(id, OpenMode.ForWrite);

					// Get extension dictionary.
					ObjectId extension_id = blkRef.ExtensionDictionary;
					// A missing or erased extension dictionary means there is nothing to upgrade.
					if (extension_id.IsNull ||
					  !extension_id.IsValid ||
					  extension_id.IsErased ||
					  extension_id.IsEffectivelyErased)
					{
						tr.Commit();
						return;
					}
					DBDictionary extension = (DBDictionary)tr.GetObject(extension_id, OpenMode.ForWrite);

					// Check for alignment Xrecord.
					if (extension.Contains("Alignment"))
					{
						// 0 = null(int16)(ushort)
						// 1 = alignment(string)
						Xrecord xrec = (Xrecord)tr.GetObject(extension.GetAt("Alignment"), OpenMode.ForWrite);
						TypedValue[] data = xrec.Data.AsArray();
						// Only a two-value record holding a soft pointer at index 1 is treated as
						// old-format. A record already rewritten to a single handle is skipped, so
						// running again is harmless.
						if (data == null || data.Length != 2)
						{
							tr.Commit();
							return;
						}
						if (data[1].TypeCode != (int)DxfCode.SoftPointerId)
						{
							tr.Commit();
							return;
						}

						// Get alignment.
						ObjectId al_id = (ObjectId)data[1].Value;
						// A pointer to a missing alignment leaves nothing to convert, so the
						// record is removed from the dictionary.
						if (al_id.IsNull ||
						  !al_id.IsValid ||
						  al_id.IsErased ||
						  al_id.IsEffectivelyErased)
						{
							// Remove Xrecord.
							xrec.Erase();
							extension.Remove("Alignment");
						}
						else
						{
							// Get alignment.
							Alignment al = (Alignment)tr.GetObject(al_id, OpenMode.ForRead);

							// Set data.
							ResultBuffer xdata_parsed = new ResultBuffer();
							// The old pair is replaced by a single handle value.
							xdata_parsed.Add(new TypedValue((int)DxfCode.Handle, al.Handle));
							xrec.Data = xdata_parsed;
						}
					}

					// Commit
					tr.Commit();
				}
			}
			catch (Exception ex)
			{
				Common.LogUtility.Log("Upgrade - UpgradeBlockAlignment: " + ex.Message);
			}
		}

		/// <summary>
		/// Converts 2017 block connector data to post to new version.
		/// </summary>
		/// <param name="id"></param>
		internal static void UpgradeBlockConnector(ObjectId id)
		{
			try
			{
				// The block is only opened for reading here. Writes go through the AddXrecord and
				// RemoveXrecord helpers.
				using (Transaction tr = Active.Database.TransactionManager.StartOpenCloseTransaction())
				{
					// Get block reference.
					BlockReference blkRef = (BlockReference)tr.GetObject(id, OpenMode.ForRead);

					// Get extension dictionary.
					ObjectId extension_id = blkRef.ExtensionDictionary;
					if (extension_id.IsNull ||
					  !extension_id.IsValid ||
					  extension_id.IsErased ||
					  extension_id.IsEffectivelyErased)
					{
						tr.Commit();
						return;
					}
					DBDictionary extension = (DBDictionary)tr.GetObject(extension_id, OpenMode.ForRead);
					if (!extension.Contains("Connector"))
					{
						tr.Commit();
						return;
					}

					// 0 = null(int16)(int)
					// 1 = string(string)
					// 2 = handle(int64)(long)
					Xrecord xrec = (Xrecord)tr.GetObject(extension.GetAt("Connector"), OpenMode.ForRead);
					TypedValue[] data = xrec.Data.AsArray();
					// Only the two-value old format is handled. The comment above lists three
					// slots, but a third value leads to an early return.
					if (data == null || data.Length != 2)
					{
						tr.Commit();
						return;
					}
					// The cast expects index 0 to hold a string. A non-string value throws, and
					// the catch below logs it.
					if ((string)data[0].Value != "panel" && (string)data[0].Value != "post")
					{
						tr.Commit();
						return;
					}
					if (data[1].TypeCode != (int)DxfCode.SoftPointerId)
					{
						tr.Commit();
						return;
					}

					// Get line.
					ObjectId line_id = (ObjectId)data[1].Value;
					// A dead line reference drops the Connector record. A live one is rewritten as
					// a single handle.
					if (line_id.IsNull ||
					  !line_id.IsValid ||
					  line_id.IsErased ||
					  line_id.IsEffectivelyErased)
					{
						// Clear Xrecord.
						PeltelinSigns.RemoveXrecord(id, "Connector");
					}
					else
					{
						ResultBuffer xdata_parsed = new ResultBuffer();
						xdata_parsed.Add(new TypedValue((int)DxfCode.Handle, PeltelinSigns.GetHandle(line_id)));
						PeltelinSigns.AddXrecord(id, "Connector", xdata_parsed);
					}

					// Commit.
					tr.Commit();
				}
			}
			catch (Exception ex)
			{
				Common.LogUtility.Log("Upgrade - UpgradeBlockConnector: " + ex.Message);
			}
		}

		/// <summary>
		/// Convert 2017 line connector data to post to new version.
		/// </summary>
		/// <param name="id"></param>
		internal static void UpgradeLineConnector(ObjectId id)
		{
			try
			{
				// 0 = string(string)
				// 1 = post(soft pointer)(330)
				// 2 = panel(soft pointer)(330)
				TypedValue[] values = PeltelinSigns.GetXrecordValues(id, "Connector");
				// Only the three-value old line format is converted. Other shapes, including
				// already-upgraded four-value records, are left as they are.
				if (values == null || values.Length != 3) return;
				if ((string)values[0].Value != "connector") return;
				if (values[1].TypeCode != (int)DxfCode.SoftPointerId || values[2].TypeCode != (int)DxfCode.SoftPointerId) return;
				ObjectId post_id = (ObjectId)values[1].Value;
				ObjectId panel_id = (ObjectId)values[2].Value;
				// Both ends must still exist. If either is gone, the whole connector record is
				// removed.
				if (!panel_id.IsNull &&
			  panel_id.IsValid &&
			  !panel_id.IsErased &&
			  !panel_id.IsEffectivelyErased &&
				!post_id.IsNull &&
				post_id.IsValid &&
				!post_id.IsErased &&
				!post_id.IsEffectivelyErased)
				{
					ResultBuffer buff = new ResultBuffer();
					// The type and key slots are written as empty handle values. The post handle
					// is at index 1 and the panel handle at index 3.
					buff.Add(new TypedValue((int)DxfCode.Handle, null)); // type
					buff.Add(new TypedValue((int)DxfCode.Handle, PeltelinSigns.GetHandle(post_id))); // post
					buff.Add(new TypedValue((int)DxfCode.Handle, null)); // key
					buff.Add(new TypedValue((int)DxfCode.Handle, PeltelinSigns.GetHandle(panel_id))); // panel
					PeltelinSigns.AddXrecord(id, "Connector", buff);
				}
				else
				{
					// Clear Xrecord.
					PeltelinSigns.RemoveXrecord(id, "Connector");
				}
			}
			catch (Exception ex)
			{
				Common.LogUtility.Log("Upgrade - UpgradeLineConnector: " + ex.Message);
			}
		}

		/// <summary>
		/// Upgrades 2016 & 2017 sign xdata.
		/// </summary>
		/// <param name="id"></param>
		internal static void UpgradeSign(ObjectId id)
		{
			try
			{
				using (Transaction tr = Active.Database.TransactionManager.StartOpenCloseTransaction())
				{
					// Get the label.
					NoteLabel label = (NoteLabel)tr.GetObject(id, OpenMode.ForRead);
					ObjectId label_extension_id = label.ExtensionDictionary;
					// A label with no extension dictionary carries no sign link.
					if (label_extension_id == ObjectId.Null)
					{
						tr.Commit();
						return;
					}
					DBDictionary label_extension = (DBDictionary)tr.GetObject(label_extension_id, OpenMode.ForRead);
					if (!label_extension.Contains("Sign"))
					{
						tr.Commit();
						return;
					}

					// 0 = block reference(soft pointer)(330)
					Xrecord xrec = (Xrecord)tr.GetObject(label_extension.GetAt("Sign"), OpenMode.ForRead);
					TypedValue[] data = xrec.Data.AsArray();
					// Only a single soft-pointer value is the old format. A single handle value
					// fails the type check below, so repeated runs skip it.
					if (data == null || data.Length != 1)
					{
						tr.Commit();
						return;
					}
					if (data[0].TypeCode != (int)DxfCode.SoftPointerId)
					{
						tr.Commit();
						return;
					}

					// Open for write.
					label = (NoteLabel)tr.GetObject(id, OpenMode.ForWrite);
					label_extension = (DBDictionary)tr.GetObject(label_extension_id, OpenMode.ForWrite);
					xrec = (Xrecord)tr.GetObject(label_extension.GetAt("Sign"), OpenMode.ForWrite);

					// Get block.
					ObjectId al_id = (ObjectId)data[0].Value;
					// A dead block reference removes the Sign record. Otherwise the pointer
					// becomes the block's handle.
					if (al_id.IsNull ||
					  !al_id.IsValid ||
					  al_id.IsErased ||
					  al_id.IsEffectivelyErased)
					{
						// Remove Xrecord.
						xrec.Erase();
						label_extension.Remove("Sign");
					}
					else
					{
						// Get block.
						BlockReference blk = (BlockReference)tr.GetObject(al_id, OpenMode.ForRead);

						// Set data.
						ResultBuffer xdata_parsed = new ResultBuffer();
						xdata_parsed.Add(new TypedValue((int)DxfCode.Handle, blk.Handle));
						xrec.Data = xdata_parsed;
					}

					// Commit
					tr.Commit();
				}
			}
			catch (Exception ex)
			{
				Common.LogUtility.Log("Upgrade - UpgradeSign: " + ex.Message);
			}
		}

		/// <summary>
		/// Converts 2017 panel xdata to 2018+
		/// </summary>
		/// <param name="id"></param>
		/// <param name="xdata_parsed"></param>
		internal static void Upgrade2017PanelXData(ObjectId id, string[] xdata_parsed)
		{
			try
			{
				// 0 = Speed
				// 1 = Series
				// 2 = Height
				// 3 = Width
				// 4 = SignState
				// 5 = UnitState
				// 6 = Rotation
				// 7 = Offset
				// 8 = Station
				// 9 = Horizontal X-Ax
				// 10 = Horizontal Y-Ax
				// 11 = Vertical X-Ax
				// 12 = Vertical Y-Ax
				// 13 = Text 
				// 14 = Type
				// 15 = **Key**
				// 16 = BlockReference
				// 17 = ID

				string text = xdata_parsed[13];
				// In this newer format the text holds two integers separated by a comma and
				// followed by ')', with the first two characters skipped. For example, "F(12,3)"
				// gives horz 12 and vert 3.
				bool locationType = true; // True == stationing, False == northings

				if (text[0] == 'F')
					locationType = true; // True == stationing, False == northings
				else
					locationType = false;

				text = text.Substring(2);
				int horz = int.Parse(text.Substring(0, text.IndexOf(',')));
				text = text.Substring(text.IndexOf(',') + 1);
				int vert = int.Parse(text.Substring(0, text.IndexOf(')')));

				ResultBuffer xdata_parsed1 = new ResultBuffer();
				xdata_parsed1.Add(new TypedValue((int)DxfCode.Text, xdata_parsed[14]));
				// Index 0 is copied as the roadway type text with no mapping, unlike the older
				// layout, which maps a numeric code.
				xdata_parsed1.Add(new TypedValue((int)DxfCode.Text, xdata_parsed[0]));
				xdata_parsed1.Add(new TypedValue((int)DxfCode.Text, xdata_parsed[1]));
				xdata_parsed1.Add(new TypedValue((int)DxfCode.Text, xdata_parsed[2]));
				xdata_parsed1.Add(new TypedValue((int)DxfCode.Text, xdata_parsed[3]));
				xdata_parsed1.Add(new TypedValue((int)DxfCode.Text, xdata_parsed[4]));
				xdata_parsed1.Add(new TypedValue((int)DxfCode.Text, xdata_parsed[5]));
				xdata_parsed1.Add(new TypedValue((int)DxfCode.Bool, locationType));
				xdata_parsed1.Add(new TypedValue((int)DxfCode.Int32, horz));
				xdata_parsed1.Add(new TypedValue((int)DxfCode.Int32, vert));
				long handle = 0;
				// An unparsable id is stored as 0.
				long.TryParse(xdata_parsed[17], out handle);
				xdata_parsed1.Add(new TypedValue((int)DxfCode.Int64, handle));

				PeltelinSigns.AddXrecord(id, "Panel", xdata_parsed1);
			}
			catch (Exception ex)
			{
				Common.LogUtility.Log("Upgrade - Upgrade2017PanelXData: " + ex.Message);
			}
		}

		/**************************************/
		/* PRIVATE METHOD(S)(PRIVMETH)
		/**************************************/

		/// <summary>
		/// Gets the id collections.
		/// </summary>
		/// <param name="blockIds"></param>
		/// <param name="lineIds"></param>
		/// <param name="labelIds"></param>
		private static void GetIds(ref List<ObjectId> blockIds, ref List<ObjectId> lineIds, ref List<ObjectId> labelIds)
		{
			try
			{
				using (Transaction tr = Active.Database.TransactionManager.StartOpenCloseTransaction())
				{
					// Get the model space.
					BlockTable bt = (BlockTable)tr.GetObject(Active.Database.BlockTableId, OpenMode.ForRead);
					// Only model space is scanned. Entities in other layouts or block definitions
					// are not upgraded.
					BlockTableRecord btr = (BlockTableRecord)tr.GetObject(bt[BlockTableRecord.ModelSpace], OpenMode.ForRead);

					// Get each entity id.
					foreach (ObjectId id in btr)
					{
						// Null, invalid or erased ids are skipped by the empty branch.
						if (id.IsNull ||
				  !id.IsValid ||
				  id.IsErased ||
				  id.IsEffectivelyErased)
						{ }
						else if (id.ObjectClass.DxfName == "INSERT")
							blockIds.Add(id);
						else if (id.ObjectClass.DxfName == "LINE")
							lineIds.Add(id);
						else if (id.ObjectClass.DxfName == "AECC_GENERAL_NOTE_LABEL")
							labelIds.Add(id);
					}

					tr.Commit();
				}
			}
			catch (Exception ex)
			{
				Common.LogUtility.Log("Upgrade - GetIds: " + ex.Message);
			}
		}

		/// <summary>
		/// Gets the Peltelin.Signs XData value from the entity.
		/// </summary>
		/// <param name="id"></param>
		/// <returns></returns>
		public static string GetXData(ObjectId id)
		{
			try
			{
				using (Transaction tr = Active.Database.TransactionManager.StartOpenCloseTransaction())
				{
					Entity entity = (Entity)tr.GetObject(id, OpenMode.ForRead);

					// Returns an empty string when the entity has no data for the application, and
					// null if reading fails.
					string xdata = GetXData(entity);

					tr.Commit();
					return xdata;
				}
			}
			catch (Exception ex)
			{
				Common.LogUtility.Log("Commons - GetXData: " + ex.Message);
			}
			return string.Empty;
		}

		/// <summary>
		/// Gets the Peltelin.Signs XData value from the entity.
		/// </summary>
		/// <param name="ent"></param>
		/// <returns></returns>
		public static string GetXData(Entity ent)
		{
			try
			{
				string xdata = string.Empty;
				ResultBuffer resBuff = ent.XData;
				if (resBuff == null) return string.Empty;
				bool nextVal = false;
				foreach (TypedValue typeVal in resBuff)
				{
					if (nextVal)
					{
						// The value is the one that directly follows the "peltelin.signs" entry.
						// If that entry comes last, the result is empty.
						xdata = typeVal.Value.ToString();
						break;
					}
					// Value.ToString throws if a value is null, and the catch then makes the
					// method return null.
					if (typeVal.Value.ToString() == "peltelin.signs")
						nextVal = true;
				}
				resBuff.Dispose();
				return xdata;
			}
			catch (Exception ex)
			{
				Common.LogUtility.Log("Commons - GetXData: " + ex.Message);
			}
			return null;
		}

		/// <summary>
		/// Clears the xdata for the given id.
		/// </summary>
		/// <param name="id"></param>
		public static void ClearXData(ObjectId id)
		{
			try
			{
				using (Transaction tr = Active.Database.TransactionManager.StartOpenCloseTransaction())
				{
					Entity ent = (Entity)tr.GetObject(id, OpenMode.ForWrite);
					ResultBuffer resBuff = ent.XData;
					// This return leaves the using block without calling Commit.
					if (resBuff == null) return;
					// Only the application name is left registered, and its data values are
					// dropped.
					ent.XData = new ResultBuffer(new TypedValue((int)DxfCode.ExtendedDataRegAppName, "peltelin.signs"));
					tr.Commit();
				}
			}
			catch (Exception ex)
			{
				Common.LogUtility.Log("Commons - GetXData: " + ex.Message);
			}
		}
	}
}
