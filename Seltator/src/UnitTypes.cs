// Replacement for the library's missing unit-system enum (thickness units of a request), written for this project.
namespace Seltator
{
    public enum UnitTypes
    {
        Metric,
        UnitedStates,
        Imperial
    }
}
