// Namespaces the files name in using directives while no type of this build stands in them.
namespace RenmeLix.Wizard { }
namespace RenmeLix.UICore { }
namespace RenmeLix.Controls { }
namespace RenmeLix.Exceptions { }
namespace ESRI.ArcGIS.GeoAnalyst { }
