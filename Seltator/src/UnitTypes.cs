// Unit system of a request's thicknesses.
namespace Seltator
{
    public enum UnitTypes
    {
        Metric,
        UnitedStates,
        Imperial
    }
}
