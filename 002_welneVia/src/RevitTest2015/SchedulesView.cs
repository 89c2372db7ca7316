using System.ComponentModel;

namespace RevitTest2015
{
    /// <summary>
    /// One schedule in the export list: the check box in CopySchedules_Form binds to IsChecked and
    /// shows Name.
    /// </summary>
    public class SchedulesView : INotifyPropertyChanged
    {
        private bool isChecked;

        public int ID { get; set; }

        public string Name { get; set; }

        public bool IsChecked
        {
            get { return isChecked; }
            set
            {
                isChecked = value;
                PropertyChanged?.Invoke(this, new PropertyChangedEventArgs("IsChecked"));
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;
    }
}
