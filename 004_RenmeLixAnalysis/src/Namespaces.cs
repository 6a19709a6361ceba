// The namespaces some files of this part import (Interfaces.Events.cs, CVConfigSettingsCollection.cs).
// Their types live in RenmeLix.Analysis itself; the declarations keep those imports valid.
namespace RenmeLix.Analysis.Events
{
}

namespace RenmeLix.Interfaces
{
}
