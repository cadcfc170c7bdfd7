/*
 * Holds the key points of a cross section, each with an offset, elevation, side and priority, in a
 * collection kept in ascending offset order. AddInOrder puts each new point at its ordered
 * position, Add appends without ordering, and SortByOffset reorders every entry after the first.
 */
using System;
using System.Collections.Generic;
using Bentley.InRoads.Sdk.CrossSection;
using Bentley.Interop.MicroStationDGN;
using Bentley.MicroStation.Elements;

namespace Bentley.SyncXS
{
    public class KeyPoints : System.Collections.CollectionBase
    {
        /// <summary>
        /// Inserts before the first entry whose offset is at least 0.001 larger; within that
        /// tolerance, a left-side point goes before lower-priority entries and a right-side point
        /// before higher-priority ones. With offsets -5, 0 and 3, a new point at 1 lands at index
        /// 2; when no entry qualifies it is appended.
        /// </summary>
        public void AddInOrder(KeyPoint NewKeyPoint)
        {
            bool Inserted = false;

            Inserted = false;

            //  The key point list needs to follow a certain order in order to be processed
            for (int i = 0; i < List.Count; i++)
            {
                KeyPoint ListElement = (KeyPoint)List[i];

                //  Compare offsets 
                if ((ListElement.Offset - NewKeyPoint.Offset >= 0.001) ||
                    ((System.Math.Abs(NewKeyPoint.Offset - ListElement.Offset) < 0.001) && (NewKeyPoint.Side == "L") && (NewKeyPoint.Priority > ListElement.Priority)) ||
                    ((System.Math.Abs(NewKeyPoint.Offset - ListElement.Offset) < 0.001) && (NewKeyPoint.Side == "R") && (NewKeyPoint.Priority < ListElement.Priority)))
                {
                    List.Insert(i, NewKeyPoint);
                    Inserted = true;  //  No need to add to list, since its been already added
                    break;
                }
            }

            //  If it wasnt inserted, add at the end
            if (!Inserted)
            {
                List.Add(NewKeyPoint);
            }
        }

        public KeyPoint this[int Index]
        {
            get
            {
                return (KeyPoint)List[Index];
            }

            set
            {
                List[Index] = value;
            }
        }
        //***********************************
        public int Add(KeyPoint NewKeyPointDef)
        {
            return (List.Add(NewKeyPointDef));
        }

        /// <summary>
        /// Compares upper-cased GUIDs, so the match ignores letter case.
        /// </summary>
        public bool ContainsGUID(string KeyPointGUID)
        {
            for (int i = 0; i < List.Count; i++)
            {
                if (((KeyPoint)List[i]).GUID.ToUpper() == KeyPointGUID.ToUpper())
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Bubble sort whose inner loop stops at j = i with i starting at 2, so index 0 is never
        /// compared or moved; entries 1 onward end in ascending offset, and equal offsets keep
        /// their order because the test is strict.
        /// </summary>
        public void SortByOffset()
        {
            KeyPoint TempKeyPoint = null;

            //  The first keypoint is always Right
            for (int i = 2; i < List.Count; i++)
            {
                for (int j = List.Count - 1; j >= i; j--)
                {

                    if (((KeyPoint)List[j]).Offset < (((KeyPoint)List[j - 1]).Offset))
                    {
                        TempKeyPoint = (KeyPoint)List[j];
                        List.RemoveAt(j);
                        List.Insert(j - 1, TempKeyPoint);
                    }
                }
            }
        }
    }

    /// <summary>
    /// The constructor sets Priority to 0, Found to false and PlanPoint to a new Point3d, while
    /// Position is the point passed in.
    /// </summary>
    public class KeyPoint
    {
        public string GUID;
        public int Priority;
        public double Offset;
        public double Elevation;
        public string Side;
        public bool Found;
        public Bentley.Interop.MicroStationDGN.Point3d PlanPoint;
        public Bentley.Interop.MicroStationDGN.Point3d Position;

        //********************************************************************
        public KeyPoint(string NewGUID, double NewOffset, double NewElevation, string NewSide, Point3d NewPosition)
        {
            GUID = NewGUID;
            Priority = 0;
            Offset = NewOffset;
            Elevation = NewElevation;
            Side = NewSide;
            Found = false;
            PlanPoint = new Point3d();
            Position = NewPosition;
        }
    }
}
