/*
 * Groups synthesis pages under integer keys; the dictionary stays null until assigned.
 */
using System.Collections.Generic;
using GalaSoft.MvvmLight.Command;

namespace TortaTix.Wpf.Model.STATUTREM.EcranSynthese
{
    public class Menu
    {
       
        public Dictionary<int, List<PageContenu>>  Menus { get; set; }
       
    }
}
