/*
 * A plain list of Relation objects that can be created empty or as a copy of any sequence.
 */
using System.Collections.Generic;

namespace CynoDor.Exporter.Models.Model
{
    public class RelationCollection : List<Relation>
    {
        public RelationCollection()
        {
            
        }

        public RelationCollection(IEnumerable<Relation> list): base(list)
        {
        }
    }
}
