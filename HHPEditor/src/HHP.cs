/*
 * Holds the parsed contents of one project file: options, window definitions, file and popup
 * lists, and alias and map tables that HHPReader fills section by section.
 */
using System.Collections.Generic;
using System.Collections;

namespace HHPEditor
{
    public class HHP
    {
        public HHP()
        {
        }
        public string Filename;
        public HHPOptions Options= new HHPOptions();
        /// <summary>
        /// Window objects keyed by WindowType; Hashtable.Add rejects a second window with the same
        /// key.
        /// </summary>
        public Hashtable Windows = new Hashtable();
        public List<string> Files = new List<string>();
        public Hashtable Aliases = new Hashtable();
        public Hashtable Mappings = new Hashtable();
        public List<string> AliasIncludes = new List<string>();
        public List<string> TextPopups = new List<string>();
        public List<string> InfoTypes = new List<string>();
        public List<string> Subsets = new List<string>();
        public List<string> MappingIncludes = new List<string>();
    }
}
