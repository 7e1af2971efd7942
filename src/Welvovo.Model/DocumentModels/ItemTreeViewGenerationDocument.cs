/*
 * A node of the checkable tree used to pick document sections: stored id, tag, header, level,
 * order and mission, with users' picks held through ItemsUser. The check state, enabled flag and
 * child nodes are NotMapped, so the tree shape and ticks exist only in memory and must be rebuilt
 * after loading.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.ComponentModel.DataAnnotations.Schema;
using System.Runtime.CompilerServices;

namespace Welvovo.Model.DocumentModels
{
    public class ItemTreeViewGenerationDocument : INotifyPropertyChanged
    {
        private bool _isChecked;

        public event PropertyChangedEventHandler PropertyChanged;
        protected void OnPropertyChanged([CallerMemberName] string name = null)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(name));
        }

        [NotMapped]
        public bool IsEnabled { get; set; } = true;

        public ItemTreeViewGenerationDocument()
        {
            SubItems = new ObservableCollection<ItemTreeViewGenerationDocument>();
            ItemsUser = new HashSet<ItemsUser>();
        }

        public int Id { get; set; }
        public int? Tag { get; set; }
        public string Header { get; set; }
        [NotMapped]
        public bool IsChecked
        {
            get { return _isChecked; }
            set
            {
                _isChecked = value;
                OnPropertyChanged("IsChecked");
            }
        }
        public int Niveau { get; set; }
        public int Ordre { get; set; }
        public int Mission { get; set; }

        public virtual ICollection<ItemsUser> ItemsUser { get; set; }

        [NotMapped]
        public ObservableCollection<ItemTreeViewGenerationDocument> SubItems { get; set; }
    }
}
