using Bentley.GeometryNET;
using Bentley.RalmeNo.LinearGeometry;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Provides services to convert source coordinates to target coordinates. 
    /// </summary>
    public sealed class GeometricSpaceCoordinateConverter
    {
        /// <summary>
        /// Converts a source coordinate in the space represented by the specified source space to corresponding world space.
        /// </summary>
        /// <param name="sourceSpace">The geometric space from which to transform.</param>
        /// <param name="sourceCoordinates">The coordinates to convert in the space indicated by the <paramref name="sourceSpace"/> to a target coordinate in the world space.</param>
        /// <param name="defaultElevation">The default elevation to be used when the source space has no elevation information and does not support 3D coordinates, i.e. is <see cref="TwoDSpace"/>.</param>
        /// <returns>The coordinates in world space.</returns>
        public static DPoint3d ConvertToWorld(GeometricSpace sourceSpace, DPoint3d sourceCoordinates, double defaultElevation)
        {
            DPoint3d convertedPosition = DPoint3d.Zero;
            switch (sourceSpace.GeometricSpaceType)
            {
                //Plan to World
                case GeometricSpaceType.PlanSpace:
                    convertedPosition = sourceCoordinates; 
                    if (defaultElevation != 0d)
                        convertedPosition.Z = defaultElevation;
                    break;
                //ThreeD to World
                case GeometricSpaceType.ThreeDSpace:
                    convertedPosition = sourceCoordinates;
                    break;
                //Longitudinal to World
                case GeometricSpaceType.LongSectionSpace:
                    {
                        LinearElement baseGeometry = (sourceSpace as LongSectionSpace).LinearDefinition.BaseGeometry;
                        if (baseGeometry != null)
                        {
                            LinearPoint pointOnPlan = baseGeometry.GetPointAtDistanceOffset(sourceCoordinates.X, 0.0d);
                            if (pointOnPlan.IsOnExtension)
                                convertedPosition = pointOnPlan.PointOnExtension;
                            else
                                convertedPosition = pointOnPlan.Coordinates;
                            convertedPosition.Z = sourceCoordinates.Y;
                        }
                        break;
                    }
                //CrossSection to World
                case GeometricSpaceType.DynamicCrossSectionSpace:
                    {
                        DynamicCrossSectionSpace crossSection = sourceSpace as DynamicCrossSectionSpace;
                        if (crossSection.LinearDefinition != null)
                        {
                            LinearPoint pointOnPlan = crossSection.LinearDefinition.PlanGeometry.GetPointAtDistanceOffset(crossSection.DistanceAlong,
                                sourceCoordinates.X);
                            if (pointOnPlan.IsOnExtension)
                                convertedPosition = pointOnPlan.PointOnExtension;
                            else
                                convertedPosition = pointOnPlan.Coordinates;
                            convertedPosition.Z = sourceCoordinates.Y;
                        }
                        break;
                    }
                case GeometricSpaceType.SuperElevationSpace:
                    {
                        LinearPoint pointOnPlan = (sourceSpace as SuperElevationSpace).LinearDefinition.BaseGeometry.
                            GetPointAtDistanceOffset(sourceCoordinates.X, 0.0d);
                        if (pointOnPlan.IsOnExtension)
                            convertedPosition = pointOnPlan.PointOnExtension;
                        else
                            convertedPosition = pointOnPlan.Coordinates;
                        convertedPosition.Z = sourceCoordinates.Y;
                        break;
                    }
                case GeometricSpaceType.LinearAssociatedSpace:
                        return (sourceSpace as LinearAssociatedSpace).ConvertToWorld(sourceCoordinates);
            }
            return convertedPosition;
        }

        /// <summary>
        /// Converts a world coordinate to a coordinate in the space represented by the specified target space.
        /// </summary>
        /// <param name="worldCoordinates">The world space coordinate to convert.</param>
        /// <param name="targetSpace">The geometric space to convert to.</param>
        /// <returns>The coordinates in the target space.</returns>
        public static DPoint3d ConvertFromWorld(DPoint3d worldCoordinates, GeometricSpace targetSpace)
        {
            DPoint3d convertedPosition = DPoint3d.Zero;
            switch (targetSpace.GeometricSpaceType)
            {
                //World to Plan
                case GeometricSpaceType.PlanSpace:
                    convertedPosition = worldCoordinates;
                    convertedPosition.Z = 0.0d;
                    break;
                //World to ThreeD
                case GeometricSpaceType.ThreeDSpace:
                    convertedPosition = worldCoordinates;
                    break;
                //World to Longitudinal
                case GeometricSpaceType.LongSectionSpace:
                    {
                        LongSectionSpace space = (targetSpace as LongSectionSpace);
                        if (space?.LinearDefinition?.BaseGeometry == null)
                        {
                            convertedPosition = worldCoordinates;
                            convertedPosition.Z = 0.0d;
                        }
                        else
                        {
                            LinearPoint pointOnPlan = space.LinearDefinition.BaseGeometry.ProjectPointOnPerpendicular(worldCoordinates);
                            //pointOnPlan.IsOnExtension = true as the pointOnPlan is the closest perpendicular of the foot point on the extension.
                            //Therefore the offset from the baseline must be calculated , in this case its the DistanceOnExtension.
                            //But pointOnPlan.DistanceOfsset will always be zero when the point is on extension....thats why we have to calculate manually
                            double offset = pointOnPlan.DistanceAlong;
                            if (pointOnPlan.IsOnExtension)
                                offset += pointOnPlan.DistanceOnExtension;
                            convertedPosition = new DPoint3d(offset, worldCoordinates.Z, 0.0d);
                        }
                        break;
                    }
                //World to Superelevation
                case GeometricSpaceType.SuperElevationSpace:
                    {
                        SuperElevationSpace space = (targetSpace as SuperElevationSpace);
                        if (space?.LinearDefinition?.BaseGeometry == null)
                        {
                            convertedPosition = worldCoordinates;
                            convertedPosition.Z = 0.0d;
                        }
                        else
                        {
                            LinearPoint pointOnPlan = space.LinearDefinition.BaseGeometry.ProjectPointOnPerpendicular(worldCoordinates);
                            //pointOnPlan.IsOnExtension = true as the pointOnPlan is the closest perpendicular of the foot point on the extension.
                            //Therefore the offset from the baseline must be calculated , in this case its the DistanceOnExtension.
                            //But pointOnPlan.DistanceOfsset will always be zero when the point is on extension....thats why we have to calculate manually
                            double offset = pointOnPlan.DistanceAlong;
                            if (pointOnPlan.IsOnExtension)
                                offset += pointOnPlan.DistanceOnExtension;
                            convertedPosition = new DPoint3d(offset, worldCoordinates.Z, 0.0d);
                        }
                        break;
                    }
                //World to Association
                case GeometricSpaceType.LinearAssociatedSpace:
                    {
                        LinearAssociatedSpace space = targetSpace as LinearAssociatedSpace;
                        if (space != null)
                            return space.ConvertFromWorld(worldCoordinates);
                        break;
                    }
            }
            return convertedPosition;
        }

        /// <summary>
        /// Converts the specified source coordinates defined in source space to coordinates in target space.
        /// </summary>
        /// <param name="sourceSpace">The source space to convert from.
        /// If <paramref name="sourceSpace"/> is null, the coordinates are interpreted to represent world coordinates.</param>
        /// <param name="sourceCoordinates">The coordinates to convert.</param>
        /// <param name="targetSpace">The target space to convert to.
        /// If specified, <paramref name="targetSpace"/> can not be null.</param>
        /// <returns>The coordinates in the target space.</returns>
        public static DPoint3d ConvertCoordinates(GeometricSpace sourceSpace , DPoint3d sourceCoordinates , GeometricSpace targetSpace)
        {
            return ConvertCoordinates(sourceSpace,sourceCoordinates,targetSpace,0.0d);
        }

        /// <summary>
        /// Converts the specified source coordinates defined in source space to coordinates in target space.
        /// </summary>
        /// <param name="sourceSpace">The source space to convert from and may be null. 
        /// If specified as null, the the coordinates are interpreted to represent world coordinates using the
        /// specified default Z-value as an elevation.</param>
        /// <param name="sourceCoordinates">The coordinates to convert.</param>
        /// <param name="targetSpace">The target space to convert to.
        /// If specified, <paramref name="targetSpace"/> can not be null.</param>
        /// <param name="defaultElevation">The default elevation to be assigned elevation of resulting coordinates' z value if
        /// coordinates are converted from <see cref="TwoDSpace"/> spaces and assigned to <see cref="ThreeDSpace"/>. The default Z-value is
        /// ignored if the source <paramref name="sourceSpace"/> is specified.</param>
        /// <returns>The coordinates in the target space.</returns>
        public static DPoint3d ConvertCoordinates(GeometricSpace sourceSpace, DPoint3d sourceCoordinates, 
            GeometricSpace targetSpace,double defaultElevation)
        {
            DPoint3d convertedPoint = DPoint3d.Zero;
            if (sourceSpace == targetSpace)
                convertedPoint = sourceCoordinates;
            else if ((sourceSpace == null) && (targetSpace !=null))
                convertedPoint = ConvertFromWorld(sourceCoordinates,targetSpace);
            else if ((sourceSpace != null) && (targetSpace == null))
                convertedPoint = ConvertToWorld(sourceSpace,sourceCoordinates,defaultElevation);
            //Source and target not null and not the same space...i.e world to world already handled
            else
                convertedPoint = ConvertFromWorld(ConvertToWorld(sourceSpace,sourceCoordinates,defaultElevation),targetSpace);
            //Nullify the Z for Plan
            if ((targetSpace is TwoDSpace) && (convertedPoint.Z != 0.0d))
                convertedPoint.Z = 0.0d;
            SectionSpace section = targetSpace as SectionSpace;
            if ((section != null) && section.IsOnClosedPlanGeometry)
            {
                if (convertedPoint.X < 0.0d)
                    convertedPoint.X = 0.0d;
                if (convertedPoint.X > section.Extent)
                    convertedPoint.X = section.Extent;
            }
            return convertedPoint;
        }
    }
}
