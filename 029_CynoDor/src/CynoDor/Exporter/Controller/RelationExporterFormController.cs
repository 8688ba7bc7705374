/*
 * Lets a form collect relations and export them to Excel: Export2Excel builds a DataSet through a
 * lazily created RelationExporter2Excel and writes it as xlsx, and GetRelationsByGroup supplies
 * the grouped relation list from GisProvider.
 */
using System.Collections.Generic;
using CynoDor.Exporter.Models;
using CynoDor.Exporter.Models.Model;

namespace CynoDor.Exporter.Controller
{
    public class RelationExporterFormController
    {
        private RelationExporter2Excel _myExporter;

        private RelationExporter2Excel MyExporter => _myExporter ?? (_myExporter = new RelationExporter2Excel());


        private RelationCollection _relationsToExport;
        
        public RelationCollection RelationsToExport => _relationsToExport ?? (_relationsToExport = new RelationCollection());

       

        /// <summary>
        /// Exports the accumulated RelationsToExport list and opens the written file; a null
        /// filename is passed on to the writer unchanged.
        /// </summary>
        public void Export2Excel(string filename=null)
        {
            Export2Excel(RelationsToExport, filename);
        }

        public void Export2Excel(IEnumerable<Relation> relations, string filename = null, bool openFile = true)
        {
            var ds = MyExporter.GetDataSetToExport(relations);
            MyExporter.WriteToXlsx(ds, filename, openFile);
        }

        public RelationCollection GetRelationsByGroup()
        {
            return GisProvider.GetRelationsByGroup();
        }

    }
}
