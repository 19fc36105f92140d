/*
 * Simple id and description parameter types share BaseParameter, which displays its Id; Source
 * displays its Description instead. Period compares and hashes by Id against any BaseParameter, so
 * two periods with the same Id count as equal.
 */
namespace MiriNia.Model
{
    public class DatasetType : BaseParameter
    {
    }

    public class BaseParameter
    {
        public string Id{ get; set; }
        public string Description { get; set; }

        public override string ToString()
        {
            return Id;
        }
    }

    public class Source : BaseParameter
    {
        public override string ToString()
        {
            return Description;
        }
    }
    
    public class ScaleFactor : BaseParameter
    {
    }

    public class Period : BaseParameter
    {
        public override bool Equals(object obj)
        {
            var other = obj as BaseParameter;

            if (other == null) return false;

            return Id.Equals(other.Id);
        }

        public override int GetHashCode()
        {
            return Id.GetHashCode();
        }
    }

}
