/*
 * Maps document-generation items and software entries onto check-box list items used by the VNext
 * list controls.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using Welvovo.Controls.Base.Extensions;
using Welvovo.Controls.VNext.ControlesUtilisateur.Models;
using Welvovo.Model.DocumentModels;
using Welvovo.Model.Entity;

namespace TortaTix.Wpf.Helpers
{
    public static class ListConversionHelper
    {
        public static List<ListCheckBoxItem> ItemTreeViewToCheckBoxItemList(List<ItemTreeViewGenerationDocument> list)
        {
            var checkBoxItems = new List<ListCheckBoxItem>();
            foreach (var item in list)
            {
                // Libelle is the description of the EMission value whose code equals the item's
                // Id. Check state and order are copied as is.
                checkBoxItems.Add(new ListCheckBoxItem()
                {
                    Id = item.Id,
                    Libelle = ((EMission)item.Id).GetDescription(),
                    IsChecked = item.IsChecked,
                    Ordre = item.Ordre
                });
            }
            return checkBoxItems;
        }

        public static ObservableCollection<ListCheckBoxItem> LogicielListToCheckBoxItemList(List<Logiciel> list)
        {
            var checkBoxItems = new ObservableCollection<ListCheckBoxItem>();
            foreach (var item in list)
            {
                checkBoxItems.Add(new ListCheckBoxItem()
                {
                    Id = item.Id,
                    Libelle = item.Nom,
                    Ordre = item.CodeLogiciel,
                    IsChecked = true // se que c'est pour afficher toutes les datagrid
                });
            }
            // Every software entry starts checked, and the result is a new collection sorted by
            // CodeLogiciel, which is stored in Ordre.
            return new ObservableCollection<ListCheckBoxItem>(checkBoxItems.OrderBy(item => item.Ordre).ToList()); ;
        }
    }
}
