// Stand-in for an outside library (the numeric core CenterSpace.NMath.Core), written from its
// callers in the statistics library. Not the maker's code.
// The statistics library imports the namespace CenterSpace.NMath.Core.GarbageCollection and uses
// nothing from it; a namespace only exists in an assembly that holds a type, hence this one.
namespace CenterSpace.NMath.Core.GarbageCollection
{
  internal static class NamespaceMarker
  {
  }
}
