/*
 * Reads light-pole and load-center attribute rows out of the active drawing and writes edited
 * values back. The two load methods walk every entity in model and paper space and keep those
 * carrying a property set named "light pole data" or "load center data". For each one they copy
 * the set's properties, pull pay item and alignment name from the entity's xdata, turn the planar
 * coordinates into latitude and longitude through the drawing's geolocation data, and compute
 * station and offset on the named alignment. The push methods take the same row objects back,
 * reopen each entity from the id text stored in the row, and write the editable properties into
 * the matching property set inside one committed transaction.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using AcApp = Autodesk.AutoCAD.ApplicationServices.Core.Application;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.Geometry;
using Autodesk.Civil.DatabaseServices;
using Autodesk.Civil.ApplicationServices;
using C3DLightPoleData;
using Autodesk.Aec.PropertyData.DatabaseServices;
using System.Windows.Forms;

namespace C3DPoleDataManager
{
    /// <summary>
    /// Holds no state: every member is static and works on whichever document is active at the
    /// moment of the call.
    /// </summary>
    class PoleDataConnector
  {
    /// <summary>
    /// Builds one LoadCenterDataObject per "load center data" property set found on a layout
    /// entity, so an entity carrying two such sets yields two rows; the list is empty when nothing
    /// matches.
    /// </summary>
    public static List<LoadCenterDataObject> LoadLoadCenterDataFromModel ()
    {
       List<LoadCenterDataObject> loadCenterDatas = new List<LoadCenterDataObject>();
          // An active document is required here, since the database is taken from
          // MdiActiveDocument.
          Database db = AcApp.DocumentManager.MdiActiveDocument.Database;
          // Only reads happen in this transaction, so it is disposed without Commit.
          using (Transaction trans = db.TransactionManager.StartTransaction())
          {
              // ObjectId.GetObject opens through the top transaction, which is the one just
              // started.
              BlockTable bt = (BlockTable)db.BlockTableId.GetObject(OpenMode.ForRead);

              foreach (ObjectId btrId in bt)
              {
                  BlockTableRecord btr = (BlockTableRecord)trans.GetObject(btrId, OpenMode.ForRead);

                  // Only layout records (model space and paper space layouts) are scanned;
                  // entities that live only inside block definitions are never visited.
                  if (btr.IsLayout)
                  {

                      foreach (ObjectId id in btr)
                      {
                          DBObject dbo = trans.GetObject(id, OpenMode.ForRead);

                          // Hides or PoleFixtures will raise exception so it will pass through
                          try
                          {
                              // Get poledata values from models
                              ObjectIdCollection propertyCollection = PropertyDataServices.GetPropertySets(dbo);
                              // Every property set attached to the entity is inspected, not just
                              // the first.
                              foreach (ObjectId objId in propertyCollection)
                              {
                                  PropertySet propSet = (PropertySet)objId.GetObject(OpenMode.ForRead);
                                  // The definition name is lower-cased before comparing, so any
                                  // capitalisation of "Load Center Data" matches.
                                  if (propSet.PropertySetDefinitionName.ToLower() == "load center data")
                                  {                               
                                      LoadCenterDataObject loadCenterData = new LoadCenterDataObject();
                                      // ObjectId text comes with surrounding parentheses; removing
                                      // them leaves the bare value that the push methods hand to
                                      // Helper.ConvertStringToDBObjectId to reopen the entity.
                                      loadCenterData.strDBObjectId = id.ToString().Replace("(", "").Replace(")", "");
                                      // A missing "Number" property or a non-string value throws
                                      // here and is swallowed, leaving loadCenterNumber at its
                                      // default while the rest of the row is still built.
                                      try { int Number = propSet.PropertyNameToId("Number"); loadCenterData.loadCenterNumber = (string)propSet.GetAt(Number); }
                                      catch { }
                                      // These stay 0 unless the entity is a CogoPoint, and the
                                      // zeros then feed the geolocation and station steps below.
                                      double northing = 0;
                                      double easting = 0;
                                      if (dbo.GetType() == typeof(CogoPoint))
                                      {
                                          // Use the CAD Eastings and Northings for creating StationsOffsets Values to the  Alignment Object
                                          easting = ((CogoPoint)dbo).Easting;
                                          // Only the displayed values are rounded, e.g.
                                          // 512345.6789 becomes 512345.68; the unrounded easting
                                          // and northing are what the later transforms and
                                          // StationOffset use.
                                          loadCenterData.easting = Math.Round(easting,2);
                                          northing = ((CogoPoint)dbo).Northing;
                                          loadCenterData.northing = Math.Round(northing,2);
                                      }

                                      // Get Station Equation for the given Field Location using the Eastings Northing calculated from CAD 
                                      // Also the Name of the Alignment on which the field is located
                                      ResultBuffer resultBuffer = dbo.GetXDataForApplication("ZalroRa");
                                      // A null buffer means the entity has no xdata under that
                                      // application name, so payItemNumber and alignment keep
                                      // their defaults.
                                      if (resultBuffer != null)
                                      {
                                          ResultBufferEnumerator resultBufferEnumerator = resultBuffer.GetEnumerator();
                                          // Each xdata item is matched on its text form,
                                          // lower-cased, so "PayItem" and "AlignmentName" are
                                          // found in any capitalisation; if several items match,
                                          // the last one wins.
                                          while (resultBufferEnumerator.MoveNext())
                                          {
                                              TypedValue value = resultBufferEnumerator.Current;
                                              if (value.ToString().ToLower().Contains("payitem"))
                                              {
                                                  // StripXDataToValue keeps the text after the first
                                                  // '=' and before the last ')'.
                                                  loadCenterData.payItemNumber = StripXDataToValue(value.ToString());
                                              }
                                              if (value.ToString().ToLower().Contains("alignmentname"))
                                              {
                                                  loadCenterData.alignment = StripXDataToValue(value.ToString());
                                              }
                                          }
                                      }

                                      // Get Lat and Long values for the Poles based on Eastings and Northing

                                      GeoLocationData geoData = (GeoLocationData)trans.GetObject(db.GeoDataObject, OpenMode.ForRead);
                                      // Elevation is fixed at 0, so only the horizontal position
                                      // affects the geographic result.
                                      Point3d point3D = new Point3d(easting, northing, 0);
                                      // TransformToLonLatAlt returns longitude in X and latitude
                                      // in Y.
                                      Point3d transformPoint3d = geoData.TransformToLonLatAlt(point3D);
                                      loadCenterData.latitude = transformPoint3d.Y;
                                      loadCenterData.longitude = transformPoint3d.X;


                                      // When no alignment name was read from xdata, the lookup
                                      // gets a null or default name and the not-found branch below
                                      // is the expected outcome.
                                      Autodesk.Civil.DatabaseServices.Alignment alignment = Helper.GetAlignmentByName(loadCenterData.alignment);
                                      
                                      if (alignment != null)
                                      {
                                          double station = 0;
                                          double offset = 0;
                                          // StationOffset projects the point onto the alignment
                                          // and fills station and offset through the ref
                                          // arguments.
                                          alignment.StationOffset(easting, northing, ref station, ref offset);
                                          // The numeric station is formatted with the alignment's
                                          // station equations applied, so the text can differ from
                                          // the raw distance along the alignment.
                                          string strStation = alignment.GetStationStringWithEquations(station);
                                          loadCenterData.station = strStation;
                                          // Offset is stored as text rounded to two places, e.g.
                                          // -12.347 becomes "-12.35".
                                          loadCenterData.offset = Math.Round(offset,2).ToString();
                                      }
                                      else
                                      {
                                          // The suffix is appended to whatever name was read, so
                                          // an entity whose xdata named "Main" shows "Main(Not
                                          // found)".
                                          loadCenterData.alignment = loadCenterData.alignment + "(Not found)";
                                          loadCenterData.station = "Not Found";
                                          loadCenterData.offset = "Not Found";
                                      }

                                      // A row is added only after every step above succeeded; any
                                      // exception from the property sets, geolocation data or
                                      // alignment lookup skips the whole entity through the outer
                                      // catch.
                                      loadCenterDatas.Add(loadCenterData);
                                  }
                              }
                          }
                          catch (System.Exception e)
                          {
                          }

                      }

                  }
              }
          }
       // Callers always receive a list, never null.
       return loadCenterDatas;
  }
    /// <summary>
    /// Same traversal as the load center reader, but it copies the full light pole property list
    /// and takes coordinates from the property set rather than from the entity geometry.
    /// </summary>
    public static List<LightPoleDataObject> LoadLightPoleDataFromModel() {

          List<LightPoleDataObject> lightPoleDatas = new List<LightPoleDataObject>();
          Database db = AcApp.DocumentManager.MdiActiveDocument.Database;
          using (Transaction trans = db.TransactionManager.StartTransaction())
          {
              BlockTable bt = (BlockTable)db.BlockTableId.GetObject(OpenMode.ForRead);

              foreach (ObjectId btrId in bt)
              {
                  BlockTableRecord btr = (BlockTableRecord)trans.GetObject(btrId, OpenMode.ForRead);

                  if (btr.IsLayout)
                  {

                      foreach (ObjectId id in btr)
                      {
                          DBObject dbo = trans.GetObject(id, OpenMode.ForRead);

                          // Hides or PoleFixtures will raise exception so it will pass through
                          try
                          {
                              // Get poledata values from models
                              ObjectIdCollection propertyCollection = PropertyDataServices.GetPropertySets(dbo);
                              foreach (ObjectId objId in propertyCollection)
                              {
                                  PropertySet propSet = (PropertySet)objId.GetObject(OpenMode.ForRead);
                                  // One row per matching property set, compared case-insensitively
                                  // like the load center reader.
                                  if (propSet.PropertySetDefinitionName.ToLower() == "light pole data")
                                  {
                                      LightPoleDataObject lightPoleData = new LightPoleDataObject();
                                      lightPoleData.strDBObjectId = id.ToString().Replace("(", "").Replace(")", "");
                                      // Map the popertdes associated to pole block
                                      try { int PoleNumber = propSet.PropertyNameToId("PoleNumber"); lightPoleData.poleNumber = (string)propSet.GetAt(PoleNumber); }
                                      catch {}
                                      // Each property is read in its own try, so one missing name
                                      // or non-string value leaves only that field at its default
                                      // and does not stop the others.
                                      try { int Owner = propSet.PropertyNameToId("Owner"); lightPoleData.poleOwner = (string)propSet.GetAt(Owner); } 
                                      catch { }
                                      try { int MaintainingAgency = propSet.PropertyNameToId("MaintainingAgency"); lightPoleData.maintainingAgency = (string)propSet.GetAt(MaintainingAgency); }
                                      catch { }
                                      try { int Type = propSet.PropertyNameToId("Type"); lightPoleData.poleType = (string)propSet.GetAt(Type);}
                                      catch { }
                                      try { int FoundationType = propSet.PropertyNameToId("FoundationType"); lightPoleData.foundationType = (string)propSet.GetAt(FoundationType); }
                                      catch { }
                                      try { int ArmLength = propSet.PropertyNameToId("ArmLength"); lightPoleData.armLength = (string)propSet.GetAt(ArmLength); }
                                      catch { }
                                      try { int NoOfLuminarire = propSet.PropertyNameToId("NoOfLuminaires"); lightPoleData.numberOfLuminaires=(string)propSet.GetAt(NoOfLuminarire);}
                                      catch { }
                                      try { int LuminType = propSet.PropertyNameToId("LuminType"); lightPoleData.luminaireType = (string)propSet.GetAt(LuminType); }
                                      catch { }
                                      try { int LuminMakeModel = propSet.PropertyNameToId("LuminMakeModel"); lightPoleData.luminaireMakeModel = (string)propSet.GetAt(LuminMakeModel); }
                                      catch { }
                                      try { int LuminLumens = propSet.PropertyNameToId("LuminLumens"); lightPoleData.luminaireLumens = (string)propSet.GetAt(LuminLumens); }
                                      catch { }
                                      try { int LuminIES = propSet.PropertyNameToId("LuminIES"); lightPoleData.luminaireIESDistributionType = (string)propSet.GetAt(LuminIES); }
                                      catch { }
                                      try { int LuminCCT = propSet.PropertyNameToId("LuminCCT"); lightPoleData.luminaireCCT = (string)propSet.GetAt(LuminCCT); }
                                      catch { }
                                      try { int LuminMountingHeight = propSet.PropertyNameToId("LuminMountingHeight"); lightPoleData.luminaireMountingHeight = (string)propSet.GetAt(LuminMountingHeight); }
                                      catch { }
                                      try { int LuminTilt = propSet.PropertyNameToId("LuminTilt"); lightPoleData.luminaireTilt = (string)propSet.GetAt(LuminTilt); }
                                      catch { }
                                      try { int LuminWatts = propSet.PropertyNameToId("LuminWatts"); lightPoleData.luminaireWattage = (string)propSet.GetAt(LuminWatts); }
                                      catch { }
                                      try { int LuminVolts = propSet.PropertyNameToId("LuminVolts"); lightPoleData.luminaireVoltage = (string)propSet.GetAt(LuminVolts); }
                                      catch { }
                                      try { int LoadCenterNo = propSet.PropertyNameToId("LoadCenterNo"); lightPoleData.loadCenterNumber = (string)propSet.GetAt(LoadCenterNo); }
                                      catch { }
                                      try { int CircuitNo = propSet.PropertyNameToId("CircuitNo"); lightPoleData.circuitNumber = (string)propSet.GetAt(CircuitNo); }
                                      catch { }
                                      try { int ArmRise = propSet.PropertyNameToId("ArmRise"); lightPoleData.armRise = (string)propSet.GetAt(ArmRise); }
                                      catch { }
                                      // Easting and northing come from the LocationX and LocationY
                                      // properties; if either read fails, that coordinate stays 0
                                      // for the transform and station steps.
                                      double northing = 0;
                                      double easting = 0;
                                      // The (double) unboxing only works when the stored value is
                                      // a double; an int or string value throws, leaving easting
                                      // at 0 and the displayed field unset.
                                      try{int LocationX = propSet.PropertyNameToId("LocationX"); easting = (double)propSet.GetAt(LocationX); lightPoleData.easting= Math.Round((double)propSet.GetAt(LocationX),2);}
                                      catch { }
                                      try{int LocationY = propSet.PropertyNameToId("LocationY"); northing = (double)propSet.GetAt(LocationY); lightPoleData.northing= Math.Round((double)propSet.GetAt(LocationY),2);}
                                      catch { }

                                      // Get Station Equation for the given Field Location using the Eastings Northing calculated from CAD 
                                      // Also the Name of the Alignment on which the field is located
                                      ResultBuffer resultBuffer = dbo.GetXDataForApplication("ZalroRa");
                                      // As in the load center reader, missing xdata leaves
                                      // payItemNumber and alignment unset.
                                      if (resultBuffer != null)
                                      {
                                          ResultBufferEnumerator resultBufferEnumerator = resultBuffer.GetEnumerator();
                                          while (resultBufferEnumerator.MoveNext())
                                          {
                                              TypedValue value = resultBufferEnumerator.Current;
                                              // Both checks run on every item, so one item can set
                                              // either field, and later matches overwrite earlier
                                              // ones.
                                              if (value.ToString().ToLower().Contains("payitem"))
                                              {
                                                  lightPoleData.payItemNumber = StripXDataToValue(value.ToString());
                                              }
                                              if (value.ToString().ToLower().Contains("alignmentname"))
                                              {
                                                  lightPoleData.alignment = StripXDataToValue(value.ToString());
                                              }
                                          }
                                      }

                                      // Get Lat and Long values for the Poles based on Eastings and Northing

                                      GeoLocationData geoData = (GeoLocationData)trans.GetObject(db.GeoDataObject, OpenMode.ForRead);
                                      Point3d point3D = new Point3d(easting, northing, 0);
                                      // The result carries longitude in X and latitude in Y, which
                                      // is why they are assigned crosswise below.
                                      Point3d transformPoint3d = geoData.TransformToLonLatAlt(point3D);
                                      lightPoleData.latitude = transformPoint3d.Y;
                                      lightPoleData.longitude = transformPoint3d.X;

                                      Point3d retransformPoint3d = geoData.TransformFromLonLatAlt(transformPoint3d);


                                      // A null alignment sends the row to the not-found branch
                                      // instead of failing.
                                      Autodesk.Civil.DatabaseServices.Alignment alignment = Helper.GetAlignmentByName(lightPoleData.alignment);

                                      if (alignment != null)
                                      {
                                          double station = 0;
                                          double offset = 0;
                                          // The unrounded coordinates from LocationX and LocationY
                                          // are projected, not the two-decimal values shown in the
                                          // grid.
                                          alignment.StationOffset(easting,northing, ref station, ref offset);
                                          string strStation = alignment.GetStationStringWithEquations(station);
                                          lightPoleData.station = strStation;
                                          // Offset text is rounded to two decimals, e.g. 3.456
                                          // gives "3.46".
                                          lightPoleData.offset = Math.Round(offset,2).ToString();

                                      }
                                      else
                                      {
                                          // The station and offset columns then hold the literal
                                          // text "Not Found" rather than numbers.
                                          lightPoleData.alignment = lightPoleData.alignment + "(Not found)";
                                          lightPoleData.station = "Not Found";
                                          lightPoleData.offset = "Not Found";
                                      }

                                      // Reached only when nothing above threw; any exception drops
                                      // this entity from the list.
                                      lightPoleDatas.Add(lightPoleData);
                                  }
                              }
                          }
                          catch (System.Exception e)
                          {
                          }

                      }

                  }
              }
          }
          // An empty list comes back when no light pole property sets exist.
          return lightPoleDatas;
      }

    /// <summary>
    /// Cuts the value out of an xdata item's text. For "(1000,PayItem=0715-1-1)", IndexOf finds the
    /// '=', the substring after it is "0715-1-1)", the last ')' is at index 8, and the result is
    /// "0715-1-1".
    /// </summary>
    private static string StripXDataToValue(string xdataValue)
    {
      string value = string.Empty ;
      // Without an '=', pos is -1 and Substring(0) keeps the whole text.
      int pos = xdataValue.IndexOf("=");
      value = xdataValue.Substring(pos + 1);
      int readToPos = value.LastIndexOf(")");
      // The test is > 0, not >= 0, so when the value is empty and ')' sits at index 0, the ')' is
      // kept and returned.
      if (readToPos > 0) {
          value = value.Substring(0, readToPos);
      }

      return value;
    }

    /// <summary>
    /// Writes each row's loadCenterNumber back into the "load center data" property set of the
    /// entity named by its strDBObjectId.
    /// </summary>
    public static void PushLoadCenterDataToModel(List<LoadCenterDataObject> loadCenterdatas)
    {
      Document dbDoc = AcApp.DocumentManager.MdiActiveDocument;
      Database db = AcApp.DocumentManager.MdiActiveDocument.Database;
      
      // Database changes need a document lock when no command context holds one.
      using (DocumentLock docLock = dbDoc.LockDocument())
          {
          using (Transaction trans = db.TransactionManager.StartTransaction())
          {

              // The block table and layout records are opened for write even though only the
              // entities themselves are modified.
              BlockTable bt = (BlockTable)db.BlockTableId.GetObject(OpenMode.ForWrite);

              // Export the LoadCenter Data
              foreach (ObjectId btrId in bt)
              {
                  BlockTableRecord btr = (BlockTableRecord)trans.GetObject(btrId, OpenMode.ForWrite);

                  if (btr.IsLayout)
                  {
                      // The row loop does not use btr, so the full list is written once for each
                      // layout record found in the block table.
                      foreach (LoadCenterDataObject loadCenterDataObject in loadCenterdatas)
                      {
                          // The id text is the parenthesis-free value produced by the load
                          // methods.
                          ObjectId id = Helper.ConvertStringToDBObjectId(loadCenterDataObject.strDBObjectId);
                          DBObject dbo = trans.GetObject(id, OpenMode.ForWrite);

                          // Hides or PoleFixtures will raise exception so it will pass through
                          try
                          {
                              // Iterate through AecPropertySets for the given Pole 
                              ObjectIdCollection propertyCollection = PropertyDataServices.GetPropertySets(dbo);
                              foreach (ObjectId objId in propertyCollection)
                              {
                                  PropertySet propSet = (PropertySet)objId.GetObject(OpenMode.ForWrite) ;

                                  // Only sets whose definition name lowers to "load center data"
                                  // are written, and only while IsWriteEnabled is true; a missing
                                  // "Number" property is swallowed.
                                  if (propSet.PropertySetDefinitionName.ToLower() == "load center data" )
                                  {
                                      // Map the poperties associated to pole block
                                      try { int Number = propSet.PropertyNameToId("Number"); if (propSet.IsWriteEnabled) { propSet.SetAt(Number, loadCenterDataObject.loadCenterNumber); } }
                                      catch { }

                                  }
                               }
                          }
                          catch { }
                      }
                  }
              }
              // All rows are saved by this single commit; an exception raised outside the try
              // blocks before this point disposes the transaction and abandons every change.
              trans.Commit();
          }
        }
    }
    /// <summary>
    /// Writes the editable light pole fields back in a single pass over the rows, opening each
    /// entity directly from its stored id without walking the block table.
    /// </summary>
    public static void PushLightPoleDataToModel(List<LightPoleDataObject> lightPoleDatas)
    {
      Document dbDoc = AcApp.DocumentManager.MdiActiveDocument;
      Database db = AcApp.DocumentManager.MdiActiveDocument.Database;

      using(DocumentLock docLock = dbDoc.LockDocument()){
        using (Transaction trans = db.TransactionManager.StartTransaction())
        {
            foreach (LightPoleDataObject lightPoleDataObject in lightPoleDatas)
            {
                ObjectId id = Helper.ConvertStringToDBObjectId(lightPoleDataObject.strDBObjectId);
                // The entity is opened before the try block, so a failure here is not absorbed by
                // its catch and ends the whole push before Commit.
                DBObject dbo = trans.GetObject(id, OpenMode.ForWrite);

                // Hides or PoleFixtures will raise exception so it will pass through
                try
                {
                    // Iterate through AecPropertySets for the given Pole 
                    ObjectIdCollection propertyCollection = PropertyDataServices.GetPropertySets(dbo);
                    foreach (ObjectId objId in propertyCollection)
                    {
                        // Property sets must be opened for write for the SetAt calls below to take
                        // effect.
                        PropertySet propSet = (PropertySet)objId.GetObject(OpenMode.ForWrite);

                        // Process the LightPole Dialog Properties & Light Pole Transects Properties 
                        if (propSet.PropertySetDefinitionName.ToLower() == "light pole data")
                            {
                              // Map the poperties associated to pole block

                              try { int PoleNumber = propSet.PropertyNameToId("PoleNumber"); if (propSet.IsWriteEnabled) { propSet.SetAt(PoleNumber, lightPoleDataObject.poleNumber); } }
                              catch { }
                              // Every property is written in its own try and only when the set is
                              // write-enabled, so a name missing from the definition skips just
                              // that field.
                              try { int Owner = propSet.PropertyNameToId("Owner"); if (propSet.IsWriteEnabled) { propSet.SetAt(Owner, lightPoleDataObject.poleOwner); } }
                              catch { }
                              try { int MaintainingAgency = propSet.PropertyNameToId("MaintainingAgency"); if (propSet.IsWriteEnabled) { propSet.SetAt(MaintainingAgency, lightPoleDataObject.maintainingAgency); } }
                              catch { }
                              try { int Type = propSet.PropertyNameToId("Type"); if (propSet.IsWriteEnabled) { propSet.SetAt(Type, lightPoleDataObject.poleType); } }
                              catch { }
                              try { int FoundationType = propSet.PropertyNameToId("FoundationType"); if (propSet.IsWriteEnabled) { propSet.SetAt(FoundationType, lightPoleDataObject.foundationType); } }
                              catch { }
                              try { int ArmLength = propSet.PropertyNameToId("ArmLength"); if (propSet.IsWriteEnabled) { propSet.SetAt(ArmLength, lightPoleDataObject.armLength); } }
                              catch { }
                              try { int NoOfLuminarire = propSet.PropertyNameToId("NoOfLuminaires"); if (propSet.IsWriteEnabled) { propSet.SetAt(NoOfLuminarire, lightPoleDataObject.numberOfLuminaires); } }
                              catch { }
                              try { int LuminType = propSet.PropertyNameToId("LuminType"); if (propSet.IsWriteEnabled) { propSet.SetAt(LuminType, lightPoleDataObject.luminaireType); } }
                              catch { }
                              try { int LuminMakeModel = propSet.PropertyNameToId("LuminMakeModel"); if (propSet.IsWriteEnabled) { propSet.SetAt(LuminMakeModel, lightPoleDataObject.luminaireMakeModel); } }
                              catch { }
                              try { int LuminLumens = propSet.PropertyNameToId("LuminLumens"); if (propSet.IsWriteEnabled) { propSet.SetAt(LuminLumens, lightPoleDataObject.luminaireLumens); } }
                              catch { }
                              try { int LuminIES = propSet.PropertyNameToId("LuminIES"); if (propSet.IsWriteEnabled) { propSet.SetAt(LuminIES, lightPoleDataObject.luminaireIESDistributionType); } }
                              catch { }
                              try { int LuminCCT = propSet.PropertyNameToId("LuminCCT"); if (propSet.IsWriteEnabled) { propSet.SetAt(LuminCCT, lightPoleDataObject.luminaireCCT); } }
                              catch { }
                              try { int LuminMountingHeight = propSet.PropertyNameToId("LuminMountingHeight"); if (propSet.IsWriteEnabled) { propSet.SetAt(LuminMountingHeight, lightPoleDataObject.luminaireMountingHeight); } }
                              catch { }
                              try { int LuminTilt = propSet.PropertyNameToId("LuminTilt"); if (propSet.IsWriteEnabled) { propSet.SetAt(LuminTilt, lightPoleDataObject.luminaireTilt); } }
                              catch { }
                              try { int LuminWatts = propSet.PropertyNameToId("LuminWatts"); if (propSet.IsWriteEnabled) { propSet.SetAt(LuminWatts, lightPoleDataObject.luminaireWattage); } }
                              catch { }
                              try { int LuminVolts = propSet.PropertyNameToId("LuminVolts"); if (propSet.IsWriteEnabled) { propSet.SetAt(LuminVolts, lightPoleDataObject.luminaireVoltage); } }
                              catch { }
                              try { int LoadCenterNo = propSet.PropertyNameToId("LoadCenterNo"); if (propSet.IsWriteEnabled) { propSet.SetAt(LoadCenterNo, lightPoleDataObject.loadCenterNumber); } }
                              catch { }
                              try { int CircuitNo = propSet.PropertyNameToId("CircuitNo"); if (propSet.IsWriteEnabled) { propSet.SetAt(CircuitNo, lightPoleDataObject.circuitNumber); } }
                              catch { }
                              try { int ArmRise = propSet.PropertyNameToId("ArmRise"); if (propSet.IsWriteEnabled) { propSet.SetAt(ArmRise, lightPoleDataObject.armRise); } }
                              catch { }

                          }
                      }
                }
                catch { }
            }
            // Commits every row's writes together once the loop finishes.
            trans.Commit();
        }
      }
    }
  }
}
