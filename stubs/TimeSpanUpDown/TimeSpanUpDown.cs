// Compile-time stand-in for the WPF toolkit's TimeSpanUpDown, with only what JobManager's
// OptionsPage uses: the control in its xaml namespace and its TimeSpan? Value.
using System;
using System.Windows.Controls;
using System.Windows.Markup;

[assembly: XmlnsDefinition("http://schemas.xceed.com/wpf/xaml/toolkit", "Xceed.Wpf.Toolkit")]

namespace Xceed.Wpf.Toolkit
{
    public class TimeSpanUpDown : Control
    {
        public TimeSpan? Value { get; set; }
    }
}
