namespace Bentley.RalmeNo.CadSystem
    {
    public enum HitPriority
        {
        Highest = 0,
        Vertex = 300,
        Origin = 400,
        /// <summary>
        /// CellOrigin and Edge both equal Origin's 400. A switch cannot list them as separate
        /// cases, and ToString cannot tell them apart.
        /// </summary>
        CellOrigin = Origin,
        Edge = 400,
        Compound = 500,
        TestBox = 550,          // don't use this value (probably you want to use EDG_CLIPHIT_Box option)
        Interior = 600
        };

    }
