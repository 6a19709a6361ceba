/*
 * Declares the allocator's update-method choices and two COM-visible interfaces: an allocation
 * component with a settable name, and a collection that creates allocations by name and returns
 * them by key.
 */
using System;
using System.Windows.Forms;

using RenmeLix.Analysis;
using RenmeLix.BasicUI;
using RenmeLix.Utility;

using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;
using System.Runtime.InteropServices;

namespace RenmeLix.Allocator5
{
    public enum ecv_Allocator5UpdateMethod
    {
        None,
        UpdateRandomizedScore,
        UpdateDesirabilityScore
    };

    /// <summary>
    /// The fixed Guid gives the interface a stable identity for COM clients.
    /// </summary>
    [ComVisible(true)]
    [Guid("92BC137E-915D-420C-A80B-7B77A2811A30")]
    public interface ICVAllocation : ICVAnalysisComponent
    {
        String Name { get; set; }
    }

    [ComVisible(true)]
    [Guid("D30B8032-CFDB-4415-8B79-DA0CECCFC513")]
    public interface ICVAllocationCollection : ICVCollection
    {
        ICVAllocation NewAllocation(String Name);
        ICVAllocation this[Object Key] { get; }
    }
}
