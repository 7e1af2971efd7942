/*
 * Describes update notes. MajInfos groups a version and a tool name with a list of MajInfo
 * entries, each a label with an optional link and link title. Both classes derive from MVVM
 * Light's ObservableObject and notify only when a value actually differs.
 */
using GalaSoft.MvvmLight;
using System;
using System.Collections.Generic;

namespace TortaTix.Wpf.Model
{
    public class MajInfo : ObservableObject
    {
        private string _libelle;
        /// <summary>
        /// Plain auto-property, so assigning it raises no change notification, unlike the other
        /// members.
        /// </summary>
        public string Outil { get; set; }
        public string Libelle { get => _libelle; set { if(value != _libelle) { _libelle = value; RaisePropertyChanged("Libelle"); } } }

        private string _link;
        public string Link { get => _link; set { if (value != _link) { _link = value; RaisePropertyChanged("Link"); } } }

        private string _linkTitle;
        public string LinkTitle { get => _linkTitle; set { if (value != _linkTitle) { _linkTitle = value; RaisePropertyChanged("LinkTitle"); } } }

    }

    public class MajInfos : ObservableObject
    {
        private Version _version;
        /// <summary>
        /// System.Version overloads !=, so assigning an equal Version in a new instance raises
        /// nothing.
        /// </summary>
        public Version Version { get => _version; set { if (value != _version) { _version = value; RaisePropertyChanged("Version"); } } }

        private string _outil;
        public string Outil { get => _outil; set { if (value != _outil) { _outil = value; RaisePropertyChanged("Outil"); } } }


        private List<MajInfo> _infos;
        /// <summary>
        /// Notifies only when the list reference is replaced. Adding items to the existing List
        /// raises nothing, since List&lt;T&gt; has no collection notifications.
        /// </summary>
        public List<MajInfo> Infos { get => _infos; set { if (value != _infos) { _infos = value; RaisePropertyChanged("Infos"); } } }


    }
}
