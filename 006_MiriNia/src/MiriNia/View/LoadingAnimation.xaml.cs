using System.Windows;

namespace MiriNia.View
{
    /// <summary>
    /// Small window shown while a wizard panel loads; the ribbon opens it with Show and closes it
    /// once the panel is ready.
    /// </summary>
    public partial class LoadingAnimation : Window
    {
        public LoadingAnimation()
        {
            InitializeComponent();
        }
    }
}
