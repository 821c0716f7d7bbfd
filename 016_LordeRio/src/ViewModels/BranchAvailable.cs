/*
 * Defines an item code-name pair and a Node tree whose children sit in an observable collection.
 */
using System.Collections.ObjectModel;

namespace LordeRio.ViewModels
{
    public class ItemClass
    {
        public string ItemCode { get; set; }
        public string ItemName { get; set; }
    }

    public class Node
    {
        public string Name { get; set; }
        public ObservableCollection < Node > Nodes { get; set; }
    }
}
