/*
 * Describes one exportable table by name, display alias, group and initial selected state.
 */
namespace CynoDor.Exporter.Models
{
    public class Relation
    {
        public string Name { get; set; } = string.Empty;

        private string _alias;

        /// <summary>
        /// Falls back to Name when unset or empty and caches that value, so changing Name
        /// afterwards does not change an alias that has already been read.
        /// </summary>
        public string Alias
        {
            get
            {
                if (string.IsNullOrEmpty(_alias))
                {
                    _alias = Name;
                }
                return _alias;
            }
            set => _alias = value;
        }

        public string Group { get; set; } = string.Empty;
        public string GroupAlias { get; set; } = string.Empty;
        public bool Selected { get; set; }

        public Relation()
        {

        }
        
        public Relation(string name, string alias)
        {
            Name = name;
            Alias = alias;
        }
    }
}
