// Key of a quintile ranking (reference equality on purpose: equal rows must not collide).
namespace Seltator
{
    /// <summary>
    /// With Equals and GetHashCode not overridden, a dictionary keyed by these finds an entry only
    /// through the very instance stored, never through a new key built from the same values.
    /// </summary>
    public class QuintileKey
    {
        /// <summary>
        /// The @ prefix lets the parameter be named with the keyword class.
        /// </summary>
        public QuintileKey(string category, string @class, string name, string type, string unit, double thickness, double absolute)
        {
            Category = category;
            Class = @class;
            Name = name;
            Type = type;
            Unit = unit;
            Thickness = thickness;
            Absolute = absolute;
        }

        public string Category { get; }
        public string Class { get; }
        public string Name { get; }
        public string Type { get; }
        public string Unit { get; }
        public double Thickness { get; }
        public double Absolute { get; }
    }
}
