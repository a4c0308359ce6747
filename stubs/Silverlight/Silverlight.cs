// Stand-in for the Silverlight runtime, which hosts add-ons and draws their screens: the user
// control an add-on hands back, and one placeholder type in each namespace that the add-on SDK's
// files import. It draws nothing.
namespace System.Windows.Controls
{
    /// <summary>The screen an add-on returns from IAddon.Initialize.</summary>
    public class UserControl
    {
    }
}

namespace System.Windows.Browser
{
    /// <summary>Placeholder for Silverlight's browser bridge.</summary>
    public static class HtmlPage
    {
    }
}

namespace System.Windows.Documents
{
    /// <summary>Placeholder for Silverlight's text elements.</summary>
    public class Run
    {
    }
}

namespace System.Windows.Ink
{
    /// <summary>Placeholder for Silverlight's ink strokes.</summary>
    public class Stroke
    {
    }
}

namespace System.Windows.Media.Animation
{
    /// <summary>Placeholder for Silverlight's animations.</summary>
    public class Storyboard
    {
    }
}

namespace System.Windows.Shapes
{
    /// <summary>Placeholder for Silverlight's shapes.</summary>
    public class Rectangle
    {
    }
}
