// Key of the result cache: six fields, value equality.
using System;

namespace Seltator
{
    /// <summary>
    /// Serves as the dictionary key of the result cache. Two keys are equal only when all six
    /// fields match, and the hash below is built from the same six fields, so equal keys always
    /// hash alike.
    /// </summary>
    public class CacheKey : IEquatable<CacheKey>
    {
        public CacheKey(string category, string @class, string name, string type, string unit, double thickness)
        {
            Category = category;
            Class = @class;
            Name = name;
            Type = type;
            Unit = unit;
            Thickness = thickness;
        }

        public string Category { get; }
        public string Class { get; }
        public string Name { get; }
        public string Type { get; }
        public string Unit { get; }
        public double Thickness { get; }

        public bool Equals(CacheKey other)
        {
            // String == is ordinal and case-sensitive, in step with the ordinal hash, so "M3" and
            // "m3" make different keys. Thickness.Equals treats NaN as equal to NaN, which ==
            // would not.
            return other != null && Category == other.Category && Class == other.Class && Name == other.Name &&
                   Type == other.Type && Unit == other.Unit && Thickness.Equals(other.Thickness);
        }

        public override bool Equals(object obj) => Equals(obj as CacheKey);

        public override int GetHashCode()
        {
            // unchecked lets the multiply-add wrap on overflow instead of throwing in a checked
            // build.
            unchecked
            {
                var h = 17;
                foreach (var s in new[] { Category, Class, Name, Type, Unit })
                {
                    // A null field adds 0, so keys with null fields can still be hashed.
                    h = h * 31 + (s == null ? 0 : StringComparer.Ordinal.GetHashCode(s));
                }
                return h * 31 + Thickness.GetHashCode();
            }
        }
    }
}
