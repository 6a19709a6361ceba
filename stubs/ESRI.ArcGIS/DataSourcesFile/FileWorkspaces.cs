// Stand-in for the ArcObjects API (ESRI.ArcGIS.DataSourcesFile): the types part 004 uses, with the members
// its callers use; a plain working replacement written from the callers, not the real library.
using System;
using System.Collections.Generic;

namespace ESRI.ArcGIS.DataSourcesFile
{
    public partial class ShapefileWorkspaceFactoryClass
    {
    }


    public partial class ArcInfoWorkspaceFactoryClass
    {
    }


    public partial class PCCoverageWorkspaceFactoryClass
    {
    }


    public partial class CadWorkspaceFactoryClass
    {
    }


    public partial class TinWorkspaceFactoryClass
    {
    }


    public partial interface IArcInfoTable
    {
    }

    public partial class CadDrawingNameClass
    {
    }

    public partial interface ICadDrawingDataset
    {
    }
}
