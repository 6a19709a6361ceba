// Namespaces the wizard's files import; none of their types is used.
namespace RenmeLix.Scenarios { }
namespace RenmeLix.Maps { }
namespace RenmeLix.Map { }
namespace RenmeLix.Extensions { }
namespace RenmeLix.AnalysisUI.Commands { }
namespace RenmeLix.WebShots.Windows { }
namespace RenmeLix.WebShots.Navigation { }
