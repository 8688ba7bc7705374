/*
 * A search hit: a node id plus a list of hierarchy ids.
 */
using System;
using System.Collections.Generic;

namespace CynoDor.SharedUI.Controls.Treeview.BL
{
    public class TreeviewSearchResult
    {
        public Guid Id { get; set; }

        public List<Guid> Hierarchy { get; set; }
    }
}
