// Stand-in for the ArcObjects API (ESRI.ArcGIS.DataSourcesGDB): the types part 004 uses, with the members
// its callers use; a plain working replacement written from the callers, not the real library.
using System;
using System.Collections.Generic;

namespace ESRI.ArcGIS.DataSourcesGDB
{
    public partial class AccessWorkspaceFactoryClass
    {
    }


    public partial class FileGDBWorkspaceFactoryClass
    {
    }

    public partial class SdeWorkspaceFactoryClass
    {
    }


    public partial class FileGDBScratchWorkspaceFactoryClass
    {
    }

    public partial class FileGDBScratchWorkspaceFactory : FileGDBScratchWorkspaceFactoryClass { }
}
