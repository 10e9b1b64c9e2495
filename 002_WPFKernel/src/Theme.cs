/*
 * Declares an empty class that has only a public parameterless constructor.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media.Animation;

namespace WPFKernel
{
    public class Theme
    {
        public Theme()
        {
        }
    }
}
