using System;
using System.Linq;
using Bentley.Interop.MicroStationDGN;
using Bentley.MicroStation;
using BELTALOR.Helpers;

namespace App.Commands
{
	class ChainController
	{
		private TransientElementContainer OurShape = null;

		private TransientElementContainer Circle = null;

		private MyChain Chain = new MyChain();
		public ComplexShapeElement TryComplete()
		{
			return Chain.TryComplete();
		}

		public ComplexShapeElement AddToChain(Element element, Point3d point)
		{
			// The picked element is wrapped in its own single-element chain so its ends can be
			// compared with the stored chain.
			MyChain thechain = new MyChain();
			thechain.Add(element);



			// Here we order the points by distance from the point the user clicked. Therefore,
			// we can assume the first element in this array is closest to the user's
			// picked point.
			Point3d[] distanceSortedPoints = new Point3d[] { thechain.GetStartPoint().Value,
							   thechain.GetClosestToPoint(Chain.GetEndPoint()),
							   thechain.GetEndPoint().Value 
						}.ToList().OrderBy(p => p.Distance(point)).ToArray();

			Point3d nearestPoint = distanceSortedPoints[0];

			// Picking back onto the chain's start closes the shape, but only once it has more than
			// one element.
			if (Chain.Elements.Count > 1 && nearestPoint.PointsEqual(Chain.GetStartPoint().Value))
			{
				// If the distance to the nearest point is essentially zero, then we've picked
				// the closing point, so finish up
				return Chain.TryComplete();
			}

			// Reselecting the same element leaves the chain unchanged.
			if (thechain.ChainsEqual(this.Chain))
			{
				// Duplicate element, ignore it
				return null;
			}

			if (Chain.IsIntersecting(thechain))
			{
				// We're going to merge 
				
				//description:if a chain is intersected, then only this point will
				//be the point is precise point?
				Point3d nearest =  thechain.GetClosestToPoint(point);
				// This chain is intersecting the existing chain
               	SetMerged(Chain.TryMerge(thechain, nearest));
			}
			else
			{
				// We're going to combine at the closet point (which won't be precise.
				// This is where we use our Chain.PontsEqual() rutine), we're just double checking that the points are equal

				if (nearestPoint.PointsEqual(thechain.GetEndPoint().Value))
				{
					// The ends of this chain are out of order, so reverse this one for ease
					thechain = thechain.Reverse();
				}

				// On the first element there is no chain end to match, so the element is reversed
				// once more.
				if (Chain.Elements.Count <= 0)
				{
					// Can't tell which end of the existing chain to stitch this chain to
					// (it's the first element, so just pick one
					thechain = thechain.Reverse();
				}

                Point3d nearest = thechain.GetClosestToPoint(point);
                SetMerged(Chain.TryMerge(thechain, nearestPoint, nearest));
				
			}

			// Null means the shape is not complete yet; a finished shape is only returned on
			// closing.
			return null;
		}

		public void DrawChain()
		{
            ApplicationDgn.mdlLocate_init();
			if (!(Chain.Elements.Count > 0))
			{
				ClearTransients();
				return;
			}

			ComplexStringElement cse = this.Chain.AsComplexStringElement();

			ResetTransient(OurShape);
			this.OurShape = this.CreateTransient(cse);
		}

        public void DrawCircle(View View)
        {
            //We will scale the circle according to the given view.
            if (!(Chain.Elements.Count > 0)) 
            {
                 ResetTransient(this.Circle);
            }
            else
            {                
                Point3d origin = View.Origin;
                Point3d extent = View.Extents;
                Bentley.Interop.MicroStationDGN.Application module = AddInMain.ComApp;
                // The radius is a two hundred fiftieth of the view's origin-to-extent distance, so
                // the marker keeps a steady screen size; a diagonal of 500 gives a radius of 2.
                double radius = Math.Abs(module.Point3dDistance(ref origin, ref extent) / 250);
                Point3d endPoint = this.Chain.GetEndPoint().Value;
                Point3d point2 = new Point3d();                
                point2.X = endPoint.X - radius;
                point2.Y = endPoint.Y;

                Point3d point3 = new Point3d();                
                point3.X = endPoint.X + radius;
                point3.Y = endPoint.Y;

                Point3d point1 = new Point3d();                
                point1.X = endPoint.X;
                point1.Y = endPoint.Y + radius;


                // The three points lie on the circle around the chain end: left, right and above
                // it.
                EllipseElement circle = AddInMain.ComApp.CreateEllipseElement1(null, ref point2, ref point3, ref point1, MsdFillMode.msdFillModeNotFilled);

                ResetTransient(this.Circle);                
                this.Circle = this.CreateTransient(circle);
            }
        }

		public void ClearTransients()
		{
			// Reset the transient elements
			ResetTransient(OurShape);
            ResetTransient(this.Circle);
		}

		public void RewindChain()
		{
			// This point is the end of the chain, rewind it
			Chain = Chain.Rewind();
		}

		private void ResetTransient(TransientElementContainer trans)
		{
			if (trans != null)
				trans.Reset();
		}

		private TransientElementContainer CreateTransient(Bentley.Interop.MicroStationDGN.Element elem)
		{
			MsdTransientFlags flags = (MsdTransientFlags)32;

			return AddInMain.ComApp.CreateTransientElementContainer1(elem, flags, unchecked((MsdViewMask)(-1)), MsdDrawingMode.msdDrawingModeHilite);
		}




		private void SetMerged(MyChain merged)
		{
			if (merged == null)
				return;

			// A merge that would cross itself is dropped and the previous chain kept.
			if (merged.SelfIntersects())
			{
				return;
			}

			this.Chain = merged;
		}
	}
}
