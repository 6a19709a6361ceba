// Stand-in for the ArcObjects API (ESRI.ArcGIS.GISClient): the types part 004 uses, with the members
// its callers use; a plain working replacement written from the callers, not the real library.
using System;
using System.Collections.Generic;

namespace ESRI.ArcGIS.GISClient
{
    public partial class IMSWorkspaceFactoryClass
    {
    }

    public partial interface IIMSServiceDescription
    {
    }

    public partial interface IAGSServerObjectName
    {
    }

    public partial interface IAGSServerObjectName2
    {
    }

    public partial interface IWMSConnectionName
    {
    }
}
