/*
 * Names where a hit came from: user input, locating, snapping, data points, applications or edit
 * actions.
 */
using System;

namespace Bentley.RalmeNo.CadSystem
    {
    public enum HitSource
        {
        None,
        FromUser,
        MotionLocate,
        AccuSnap,
        TentativeSnap,
        DataPoint,
        Application,
        EditAction,
        EditActionSS         // Edit Action during selection set modification.
        };

    }
