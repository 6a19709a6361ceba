// Stand-in for the ArcObjects API (ESRI.ArcGIS.NetworkAnalyst): the types part 004 uses, with the members
// its callers use; a plain working replacement written from the callers, not the real library.
using System;
using System.Collections.Generic;

namespace ESRI.ArcGIS.NetworkAnalyst
{
    public partial interface INAContext
    {
    }

    public partial interface INAContextEdit
    {
    }

    public partial interface INAClass
    {
    }

    public partial interface INAClassFieldMap
    {
    }

    public partial class NAClassFieldMapClass
    {
    }

    public partial interface INAClassLoader
    {
    }

    public partial class NAClassLoaderClass
    {
    }

    public partial interface INALayer
    {
    }

    public partial interface INALocation
    {
    }

    public partial interface INALocator2
    {
    }

    public partial interface INALocator3
    {
    }

    public partial interface INAODCostMatrixSolver
    {
    }

    public partial class NAODCostMatrixSolverClass
    {
    }

    public partial interface INASolver
    {
    }

    public partial interface INASolverSettings
    {
    }

    public enum esriNAOutputLineType
    {
        esriNAOutputLineNone,
    }

    public enum esriNetworkForwardStarBacktrack
    {
        esriNFSBNoBacktrack,
    }

}
